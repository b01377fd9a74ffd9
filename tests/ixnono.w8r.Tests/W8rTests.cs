/*
 * xUnit tests for ixnono.w8r on top of the Windows stubs. Toasts are checked by capturing the line
 * the stub notifier writes and parsing its XML. Network flags are checked against the connectivity
 * stub, and JSON by editing parsed values. Parallel runs are off because Console.SetOut redirects
 * output for the whole process.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using ixnono.w8r;
using ixnono.w8r.json;
using Windows.Networking.Connectivity;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class W8rTests
{
    /// <summary>Runs action and gives back the toast XML that the notifier wrote.</summary>
    static XElement ShownToast(Action action)
    {
        // Output is restored in finally, so a throwing action does not leave later tests writing
        // into this buffer. Everything after the prefix must parse as one element, so action must
        // show exactly one toast.
        var output = new StringWriter();
        var console = Console.Out;
        Console.SetOut(output);
        try { action(); }
        finally { Console.SetOut(console); }
        string line = output.ToString().Trim();
        Assert.StartsWith("Toast [app] ", line);
        return XElement.Parse(line.Substring("Toast [app] ".Length));
    }

    [Fact]
    public void NetworkStateComesFromThisMachine()
    {
        var profile = NetworkInformation.GetInternetConnectionProfile();
        // Expected true only when a profile exists at InternetAccess level. The stub gives that
        // when some non-loopback interface is up and has a gateway.
        Assert.Equal(profile != null && profile.GetNetworkConnectivityLevel() == NetworkConnectivityLevel.InternetAccess, SharedClass.isInternetConnected());
        // The stub's ConnectionCost always reports Unrestricted, so metered is expected false.
        Assert.False(SharedClass.isMeteredInternetConnections());
    }

    [Fact]
    public void ShowToastShowsTitleBodyAndAudioAtOnce()
    {
        var plain = ShownToast(() => SharedClass.ShowToast("app", "Title", "Body"));
        // The default call gives the ToastText02 template, title then body, audio neither silent
        // nor looping, and no duration attribute.
        Assert.Equal("ToastText02", plain.Element("visual").Element("binding").Attribute("template").Value);
        Assert.Equal(new[] { "Title", "Body" }, plain.Descendants("text").Select(t => t.Value));
        Assert.Equal("<audio silent=\"false\" loop=\"false\" />", plain.Element("audio").ToString());
        Assert.Null(plain.Attribute("duration"));

        // With both flags true and a sound source, audio gains src, silent and loop become true,
        // and the toast gets duration long.
        var looping = ShownToast(() => SharedClass.ShowToast("app", "Title", "Body", true, "ms-winsoundevent:Notification.Looping.Alarm", true));
        Assert.Equal("<audio silent=\"true\" src=\"ms-winsoundevent:Notification.Looping.Alarm\" loop=\"true\" />", looping.Element("audio").ToString());
        Assert.Equal("long", looping.Attribute("duration").Value);
        // The seventh argument alone also gives duration long.
        Assert.Equal("long", ShownToast(() => SharedClass.ShowToast("app", "T", "B", false, "", false, true)).Attribute("duration").Value);
    }

    [Fact]
    public void Win8ToastShowsHidesAndTellsItsDismissal()
    {
        var tag = new object();
        foreach (var toast in new[] { new Win8Toast("app", "Title", "Body"), new Win8Toast("app", "Title", "Body", true, ""), new Win8Toast("app", "<toast><visual><binding template=\"ToastText01\"><text id=\"1\">Title</text></binding></visual></toast>") })
        {
            object sender = null;
            ToastDismissedEventArgs dismissed = null;
            toast.Tag = tag;
            toast.Dismissed += (s, e) => { sender = s; dismissed = e; };
            // Show writes toastXML unchanged, so the compacted parse of that output must equal it.
            Assert.Equal(toast.toastXML, ShownToast(toast.Show).ToString(SaveOptions.DisableFormatting));
            Assert.Contains("<text id=\"1\">Title</text>", toast.toastXML);
            // Hide raises Dismissed at once, with the Win8Toast itself as sender and
            // ApplicationHidden as reason, and it leaves Tag untouched.
            toast.Hide();
            Assert.Same(toast, sender);
            Assert.Equal(ToastDismissalReason.ApplicationHidden, dismissed.Reason);
            Assert.Same(tag, toast.Tag);
        }
        Assert.Throws<XmlException>(() => new Win8Toast("app", "<toast><visual>"));
    }

    [Fact]
    public void JsonWrappersReadAndChangeTheSharedValue()
    {
        var parsed = JsonValue.Parse("{\"a\":[1,\"x\",null],\"b\":{\"c\":true},\"d\":\"日本/語\"}");
        var obj = parsed.GetObject();
        Assert.Equal(1, obj["a"].GetArray()[0].GetNumber());
        Assert.True(obj["b"].GetObject()["c"].GetBoolean());
        Assert.Equal(new[] { "a", "b", "d" }, obj.Select(p => p.Key));

        obj["b"].GetObject().Add("e", JsonValue.CreateNumberValue(2.5));
        obj["a"].GetArray().RemoveAt(1);
        // After "x" is removed, a is [1,null]. Replacing index 0 gives ["\"q\"",null], whose
        // quotes Stringify escapes.
        obj["a"].GetArray()[0] = JsonValue.CreateStringValue("\"q\"");
        obj.Remove("d");
        obj["f"] = new JsonArray { JsonValue.CreateBooleanValue(false) };
        // Edits made through the objects and arrays that GetObject and GetArray return show up in
        // parsed, so they share one value.
        Assert.Equal("{\"a\":[\"\\\"q\\\"\",null],\"b\":{\"c\":true,\"e\":2.5},\"f\":[false]}", parsed.Stringify());

        Assert.False(JsonValue.TryParse("{\"a\":", out var bad));
        Assert.Null(bad);
        // Text after a complete value is an error.
        Assert.ThrowsAny<Exception>(() => JsonValue.Parse("[1] 2"));
        Assert.ThrowsAny<Exception>(() => obj["b"].GetString());
    }
}
