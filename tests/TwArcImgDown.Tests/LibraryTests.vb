Imports System.IO

Public Class LibraryTests
    Private Class MouseButtonex
        Inherits ixnono.mb.buttonex

        ''' <summary>
        ''' Presses and releases the left mouse button at x, halfway down the button.
        ''' </summary>
        Public Sub ClickAt(x As Integer)
            ' The message's lParam carries y in the high 16 bits and x in the low 16 bits. For
            ' this 50-pixel-high button and x = 190, that is (25 << 16) Or 190.
            Dim position As New IntPtr((Height \ 2) << 16 Or x)
            ' Calling WndProc directly delivers the down and up messages at once, without the
            ' message queue or the real mouse. The wParam of 1 marks the left button as held
            ' during the press.
            WndProc(Message.Create(Handle, &H201, New IntPtr(1), position))
            WndProc(Message.Create(Handle, &H202, IntPtr.Zero, position))
        End Sub
    End Class

    <Fact>
    Public Sub TheSplitButtonsArrowPartOpensItsMenuWhereTheRestClicks()
        Using form As New Form
            Dim menu As New ContextMenuStrip
            menu.Items.Add("item")
            ' The test expects x = 190 on this 200-wide button to hit the arrow part and x = 100
            ' to hit the body.
            Dim button As New MouseButtonex With {.Size = New Size(200, 50), .SplitButton = True, .UseContextMenuStripinSplitButton = True, .ContextMenuStrip = menu}
            Dim clicks As Integer = 0
            AddHandler button.Click, Sub() clicks += 1
            form.Controls.Add(button)
            form.Show()
            button.ClickAt(190)
            Assert.Equal(0, clicks)
            Assert.True(menu.Visible)
            ' The menu is closed first, so the last assertion shows that a body click does not
            ' open it.
            menu.Close()
            button.ClickAt(100)
            Assert.Equal(1, clicks)
            Assert.False(menu.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub GetSHA1HashfGivesTheSha1OfTheFilesBytes()
        Dim file = Path.GetTempFileName()
        ' The temp file is overwritten with exactly the three bytes "abc", so the expected value
        ' is the standard SHA-1 of "abc" as lowercase hex.
        IO.File.WriteAllText(file, "abc")
        Assert.Equal("a9993e364706816aba3e25717850c26c9cd0d89d", ixnono.enc.GetSHA1Hashf(file))
    End Sub

    <Fact>
    Public Sub ToJSONStringGivesTheLoadedArchiveBack()
        Dim loader As New TwArcImgDown_wl.AnalyzeTweetArchive
        ' The input mixes non-ASCII text, escaped quotes and newline, null, false and an empty
        ' array. An exact round trip needs the serializer to keep every escape, the field order
        ' and the lack of whitespace.
        Dim text = "{""tweets"":[{""id_str"":""1"",""text"":""日本語 / \""引用\""\n"",""retweet_count"":0,""geo"":null,""favorited"":false,""entities"":{""media"":[]}}]}"
        loader.LoadJSONData(text)
        Assert.Equal(text, loader.ToJSONString())
    End Sub

    <Fact>
    Public Sub MigradeTweetIndexAddsTheOlderMonthsThatTheNewerLacksWithNoCount()
        Dim newer = "var tweet_index = [{""file_name"":""data\/js\/tweets\/2013_02.js"",""tweet_count"":4}]"
        Dim older = "var tweet_index = [{""file_name"":""data\/js\/tweets\/2013_01.js"",""tweet_count"":2},{""file_name"":""data\/js\/tweets\/2013_02.js"",""tweet_count"":3}]"
        ' Only 2013_01 is missing from the newer index. It is inserted before the closing "]",
        ' between "," plus LF and a trailing LF, with tweet_count 0 and "/" where the input had
        ' "\/".
        Assert.Equal(newer.Insert(newer.Length - 1, "," & vbLf & "{""file_name"":""data/js/tweets/2013_01.js"",""tweet_count"":0}" & vbLf), TwArcImgDown_wl.AnalyzeTweetArchive.migradeTweetIndex(newer, older))
    End Sub
End Class
