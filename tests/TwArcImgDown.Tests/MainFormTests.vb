Imports System.IO
Imports System.Reflection
Imports ShellTaskbar

Public Class MainFormTests
    <Fact>
    Public Sub TheProgramStartsOnMainForm()
        Dim shown As Form = Nothing
        ' The Tick handler runs inside the message loop of the program's own Main, which blocks
        ' the test thread. Closing the visible main form ends that loop, so Invoke returns.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   shown = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) TypeOf f Is TwArcImgDown.MainForm AndAlso f.Visible)
                                   If shown IsNot Nothing Then
                                       timer.Stop()
                                       shown.Close()
                                   End If
                               End Sub
        timer.Start()
        ' Main is invoked with an empty argument array, as if started with no command-line
        ' arguments.
        GetType(TwArcImgDown.MainForm).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
        timer.Dispose()
        Assert.NotNull(shown)
        Assert.Equal("全ツイート履歴の画像データをダウンロード", shown.Text)
    End Sub

    <Fact>
    Public Sub TheFolderButtonsAndDropsFillTheBoxes()
        Dim parent = NewDir()
        Dim child = Directory.CreateDirectory(Path.Combine(parent, "child")).FullName
        Using form = ShowMainForm()
            Dim descriptions As New List(Of String)
            Using timer As New Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub()
                                           ' The folder dialog is found as the visible form whose
                                           ' AcceptButton is a Button. Its only Label is recorded,
                                           ' the matching box is emptied, and the dialog is
                                           ' accepted.
                                           Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso TypeOf f.AcceptButton Is Button)
                                           If dialog Is Nothing Then Return
                                           descriptions.Add(dialog.Controls.OfType(Of Label).Single().Text)
                                           Find(Of TextBox)(form, If(descriptions.Count = 1, "textBoxEx1", "TextBoxEx2")).Text = ""
                                           CType(dialog.AcceptButton, Button).PerformClick()
                                       End Sub
                timer.Start()
                For Each names In {({"textBoxEx1", "button1"}), ({"TextBoxEx2", "Button3"})}
                    Dim box = Find(Of ixnono.mb.TextBoxEx)(form, names(0))
                    box.Text = parent
                    Find(Of Button)(form, names(1)).PerformClick()
                    ' The dialog shows the box's cue banner as its description.
                    Assert.Equal(box.CueBanner, descriptions.Last())
                    Assert.Equal(parent, box.Text)

                    ' Two folders are dropped with child first. The box takes child, which is the
                    ' first entry of the drop.
                    Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {child, parent}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
                    ' OnDragDrop is protected, so it is reached through reflection with the drop
                    ' arguments.
                    GetType(Control).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {drop})
                    Assert.Equal(child, box.Text)
                Next
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AnalyzeOnlyWritesAUrlCacheForEachTweetsFile()
        ' Post 3 comes after the Delete_Checker post, so c.jpg must stay out of the cache. Post 2
        ' has no image, and port 9 on loopback is never fetched by analysis alone.
        Dim dir = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {
            {"2013_01", {Post("1", "http://127.0.0.1:9/media/a.jpg", "http://127.0.0.1:9/media/b.png"), Post("2"), Post("Delete_Checker"), Post("3", "http://127.0.0.1:9/media/c.jpg")}},
            {"2013_02", {Post("4", "http://127.0.0.1:9/media/d.jpg")}}})
        Using form = ShowMainForm()
            Find(Of TextBox)(form, "textBoxEx1").Text = dir
            Run(form, "aranalzeToolStripMenuItem", Res("Done"))

            Dim hash = ixnono.enc.GetSHA1Hashf(Path.Combine(dir, "data", "js", "tweets", "2013_01.js"))
            ' A cache holds "V0002", then the SHA-1 of its tweets file, then CRLF. One
            ' CRLF-terminated URL follows for each linked image, in tweet order.
            Assert.Equal("V0002" & hash & vbCrLf & "http://127.0.0.1:9/media/a.jpg" & vbCrLf & "http://127.0.0.1:9/media/b.png" & vbCrLf, ReadFile(dir, "data", "imgurl", "2013_01.js.dat"))
            Assert.EndsWith(vbCrLf & "http://127.0.0.1:9/media/d.jpg" & vbCrLf, ReadFile(dir, "data", "imgurl", "2013_02.js.dat"))

            ' A cache whose header still matches its tweets file is taken as it is.
            File.WriteAllText(Path.Combine(dir, "data", "imgurl", "2013_01.js.dat"), "V0002" & hash & vbCrLf & "http://127.0.0.1:9/media/kept.jpg" & vbCrLf)
            Run(form, "aranalzeToolStripMenuItem", Res("Done"))
            ' "kept.jpg" surviving shows that the second run did not regenerate the cache.
            Assert.Contains("kept.jpg", ReadFile(dir, "data", "imgurl", "2013_01.js.dat"))
        End Using
    End Sub

    <Fact>
    Public Sub EachJobRefusesAFolderItCannotUse()
        ' The five runs below are refused in this order: a missing folder, an empty folder, and an
        ' archive with no data\imgurl cache for download. Merging then gets the missing and empty
        ' folders as the second box.
        Dim missing = Path.Combine(NewDir(), "missing")
        Dim empty = NewDir()
        Dim archive = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2013_01", {Post("1")}}})
        Using form = ShowMainForm()
            Dim box1 = Find(Of TextBox)(form, "textBoxEx1")
            Dim box2 = Find(Of TextBox)(form, "TextBoxEx2")
            box1.Text = missing
            ClickMenu(form, "aranalzeToolStripMenuItem")
            box1.Text = empty
            ClickMenu(form, "aranalzeToolStripMenuItem")
            box1.Text = archive
            ClickMenu(form, "downloadToolStripMenuItem")
            box2.Text = missing
            ClickMenu(form, "結合ToolStripMenuItem")
            box2.Text = empty
            ClickMenu(form, "結合ToolStripMenuItem")
            ' Each refusal shows one message: the title resource, a blank line, then the message
            ' resource with the "Msg" suffix.
            Assert.Equal({"DirNotFound", "DirNotTweets", "DirNotDownloadDatas", "DirNotFound", "DirNotTweets"}.Select(Function(name) Res(name) & vbCrLf & vbCrLf & Res(name & "Msg")), Boxes.Texts)
            ' A refused job writes nothing, so the empty folder stays empty and download creates
            ' no imgurl folder.
            Assert.Empty(Directory.GetFileSystemEntries(empty))
            Assert.False(Directory.Exists(Path.Combine(archive, "data", "imgurl")))
            ' After refusals the split button is enabled again for the next job.
            Assert.True(Find(Of Button)(form, "buttonex1").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub DownloadOnlyFetchesEachSizeOfEachImageAndRewritesCopiesOfThePages()
        Using server As New ImageServer
            For Each size In {"", ":large", ":small", ":thumb", ":orig"}
                ' Each size is served under the image path plus its suffix, and the body is that
                ' same text. This way each saved file shows which request filled it.
                server.Files("/media/a.jpg" & size) = Text.Encoding.ASCII.GetBytes("a.jpg" & size)
            Next
            Dim dir = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2013_01", {Post("1", server.BaseUrl & "media/a.jpg")}}})
            Directory.CreateDirectory(Path.Combine(dir, "data", "imgurl"))
            ' The hand-written cache lists three URLs. a.jpg is served, missing.jpg is not served
            ' (404), and c.jpg is on DropUrl.
            File.WriteAllText(Path.Combine(dir, "data", "imgurl", "2013_01.js.dat"), "V0002" & vbCrLf & String.Join(vbCrLf, server.BaseUrl & "media/a.jpg", server.BaseUrl & "media/missing.jpg", server.DropUrl & "c.jpg") & vbCrLf)
            Directory.CreateDirectory(Path.Combine(dir, "data", "img"))
            File.WriteAllText(Path.Combine(dir, "data", "img", "a_small.jpg"), "already here")
            Dim original = ReadFile(dir, "data", "js", "tweets", "2013_01.js")

            Using form = ShowMainForm()
                Find(Of TextBox)(form, "textBoxEx1").Text = dir
                Run(form, "downloadToolStripMenuItem", Res("Done"))
            End Using

            ' The plain size is saved under the image's own name, and each suffixed size as
            ' name_size.jpg.
            Assert.Equal("a.jpg", ReadFile(dir, "data", "img", "a.jpg"))
            Assert.Equal("a.jpg:large", ReadFile(dir, "data", "img", "a_large.jpg"))
            Assert.Equal("already here", ReadFile(dir, "data", "img", "a_small.jpg"))
            Assert.Equal("a.jpg:thumb", ReadFile(dir, "data", "img", "a_thumb.jpg"))
            Assert.Equal("a.jpg:orig", ReadFile(dir, "data", "img", "a_orig.jpg"))
            Assert.False(server.Requests.ContainsKey("/media/a.jpg:small"))
            Assert.False(File.Exists(Path.Combine(dir, "data", "img", "missing.jpg")))

            ' An HTTP error is logged with its code and not retried; a dropped connection is tried five
            ' times for each size.
            Assert.Equal(1, server.Requests("/media/missing.jpg"))
            ' Five sizes of c.jpg, each tried five times, give 25 dropped connections.
            Assert.Equal(5 * 5, server.Dropped)
            Dim log = ReadFile(dir, "dwlog.log")
            Assert.Contains(server.BaseUrl & "media/missing.jpg : 404", log)
            Assert.Contains(server.DropUrl & "c.jpg : RetryErr", log)

            Assert.Equal(original, ReadFile(dir, "data", "js", "tweets", "2013_01.js"))
            ' The original tweets file is left unchanged. The rewritten copy goes to tweets2 with
            ' the media prefix replaced by the local img path, and tweet_index2.js and index2.html
            ' point at the copies.
            Assert.Equal(original.Replace("http:\/\/pbs.twimg.com\/media\/", "data\/img\/"), ReadFile(dir, "data", "js", "tweets2", "2013_01.js"))
            Assert.Contains("data\/js\/tweets2\/2013_01.js", ReadFile(dir, "data", "js", "tweet_index2.js"))
            Assert.Equal("<script src=""data/js/tweet_index2.js""></script>", ReadFile(dir, "index2.html"))
        End Using
    End Sub

    <Fact>
    Public Sub TheSplitButtonRunsAnalysisDownloadAndRewriteOnOneBar()
        Using server As New ImageServer
            Dim dir = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2013_01", {Post("1", server.BaseUrl & "media/a.jpg")}}})
            Using form = ShowMainForm()
                Dim labels As New List(Of String)
                AddHandler Find(Of Label)(form, "Label1").TextChanged, Sub(sender, e) labels.Add(CType(sender, Label).Text)
                Find(Of TextBox)(form, "textBoxEx1").Text = dir
                ' Clicking the split button's body runs analysis, download and rewriting in
                ' sequence.
                Find(Of Button)(form, "buttonex1").PerformClick()
                WaitForEnd(form, Res("Done"))

                Assert.True(File.Exists(Path.Combine(dir, "data", "imgurl", "2013_01.js.dat")))
                Assert.True(File.Exists(Path.Combine(dir, "data", "js", "tweets2", "2013_01.js")))
                Assert.Equal(5, server.Requests.Count)
                Assert.Contains(String.Format(Res("Analyzeing"), 1, 1), labels)
                ' One image in five sizes gives five downloads, matching the five server requests.
                Assert.Contains(String.Format(Res("Downloading2"), 5, 5), labels)
                Assert.Contains(String.Format(Res("Finnalying"), 3, 3), labels)
                Dim bar = Find(Of ixnono.mb.ProgressBarEx)(form, "ProgressBarEx1")
                ' The bar and the taskbar both end full at the same total and in the normal state.
                Assert.Equal({520, 520}, {bar.Value, bar.Maximum})
                Assert.Equal(ixnono.mb.BarState.Normal, bar.State)
                Assert.Equal(ixnono.mb.TaskBarState.Normal, CType(TaskbarList.States(form.Handle), ixnono.mb.TaskBarState))
                Assert.Equal({520UL, 520UL}, TaskbarList.Values(form.Handle))

                ' An archive that links no image runs to the end too.
                Find(Of TextBox)(form, "textBoxEx1").Text = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2013_01", {Post("2")}}})
                ' The label is cleared so that the previous run's finished text cannot satisfy the
                ' next wait.
                Find(Of Label)(form, "Label1").Text = ""
                Find(Of Button)(form, "buttonex1").PerformClick()
                WaitForEnd(form, Res("Done"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AFailedRunTurnsTheBarAndTheTaskbarRed()
        ' The tweets file holds a cut-off object, so analysis fails while parsing.
        Dim dir = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2013_01", {"{""id_str"":"}}})
        Using form = ShowMainForm()
            Find(Of TextBox)(form, "textBoxEx1").Text = dir
            ClickMenu(form, "aranalzeToolStripMenuItem")
            ' The wait ends only once the error message is shown and the split button is enabled
            ' again.
            WaitFor(Function() Boxes.Texts.Count = 1 AndAlso Find(Of Button)(form, "buttonex1").Enabled)
            Assert.StartsWith(Res("AnalyzeError"), Boxes.Texts(0))
            Assert.Equal(ixnono.mb.BarState.Danger, Find(Of ixnono.mb.ProgressBarEx)(form, "ProgressBarEx1").State)
            Assert.Equal(ixnono.mb.TaskBarState.ErrorState, CType(TaskbarList.States(form.Handle), ixnono.mb.TaskBarState))
        End Using
    End Sub

    <Fact>
    Public Sub StoppingADownloadDeletesTheHalfWrittenFile()
        Using server As New ImageServer
            Dim dir = NewDir()
            Directory.CreateDirectory(Path.Combine(dir, "data", "imgurl"))
            ' Download needs only the imgurl cache, so no tweets folder is made. The "slow" path
            ' keeps the file half-written long enough for the stop.
            File.WriteAllText(Path.Combine(dir, "data", "imgurl", "2013_01.js.dat"), "V0002" & vbCrLf & server.BaseUrl & "slow/big.jpg" & vbCrLf)
            Using form = ShowMainForm()
                Dim stopButton = Find(Of Button)(form, "Button2")
                Find(Of TextBox)(form, "textBoxEx1").Text = dir
                ClickMenu(form, "downloadToolStripMenuItem")
                ' Stop is clicked only after big.jpg exists on disk, so the cancel has a partial
                ' file to delete.
                WaitFor(Function() stopButton.Visible AndAlso File.Exists(Path.Combine(dir, "data", "img", "big.jpg")))
                stopButton.PerformClick()
                WaitForEnd(form, Res("Canceled"))
                Assert.False(File.Exists(Path.Combine(dir, "data", "img", "big.jpg")))
                Assert.False(stopButton.Visible)
                ' A cancelled run hides the stop button and re-enables the split button and the
                ' folder box.
                Assert.True(Find(Of Button)(form, "buttonex1").Enabled AndAlso Find(Of TextBox)(form, "textBoxEx1").Enabled)
            End Using
        End Using
    End Sub
End Class
