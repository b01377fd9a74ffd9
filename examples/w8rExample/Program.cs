/*
 * Console demo of ixnono.w8r. It prints the two network checks, shows a one-off toast, shows and
 * then hides a kept toast whose Dismissed handler prints the reason, and edits parsed JSON before
 * printing it.
 */
using System;
using ixnono.w8r;
using ixnono.w8r.json;

/// <summary>
/// Shows what ixnono.w8r does: network state, toasts and JSON.
/// </summary>
class Program
{
    static void Main()
    {
        Console.WriteLine("isInternetConnected: " + SharedClass.isInternetConnected());
        Console.WriteLine("isMeteredInternetConnections: " + SharedClass.isMeteredInternetConnections());

        SharedClass.ShowToast("w8rExample", "Hello", "A toast from SharedClass.ShowToast");

        var toast = new Win8Toast("w8rExample", "Kept toast", "Shown, then hidden");
        toast.Dismissed += (sender, e) => Console.WriteLine("Dismissed: " + e.Reason);
        toast.Show();
        toast.Hide();

        var json = JsonValue.Parse("{\"name\":\"ixnono\",\"tags\":[\"json\"]}").GetObject();
        json["tags"].GetArray().Add(JsonValue.CreateStringValue("edited"));
        // Count is read before "count" is added, so the value stored is 2, for name and tags.
        json["count"] = JsonValue.CreateNumberValue(json.Count);
        Console.WriteLine("JSON: " + json.Stringify());
    }
}
