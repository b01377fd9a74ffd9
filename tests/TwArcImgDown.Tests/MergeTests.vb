Imports System.IO

Public Class MergeTests
    <Fact>
    Public Sub MergeWritesTheNewerArchiveIntoTheOlderKeepingThePostsItLacks()
        ' The posts are numbered so the outcome can be followed. Post 1 and post 3 are in both
        ' archives, and post 2 is only in the older 2013_01. 2012_12 is only in the older archive,
        ' and 2013_03 only in the newer.
        Dim older = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2012_12", {Post("0")}}, {"2013_01", {Post("1"), Post("2")}}, {"2013_02", {Post("3")}}})
        Dim olderOnly = ReadFile(older, "data", "js", "tweets", "2012_12.js")
        Dim newer = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2013_01", {Post("1"), Post("5")}}, {"2013_02", {Post("3"), Post("4")}}, {"2013_03", {Post("6")}}})
        Using form = ShowMainForm()
            Find(Of TextBox)(form, "textBoxEx1").Text = older
            Find(Of TextBox)(form, "TextBoxEx2").Text = newer
            Run(form, "結合ToolStripMenuItem", Res("Done"))

            ' The newer posts, then the marker post, then the older post that the newer file lacks.
            Dim newText = ReadFile(newer, "data", "js", "tweets", "2013_01.js")
            Dim merged = ReadFile(older, "data", "js", "tweets", "2013_01.js")
            ' The newer file, without its closing "]", is followed by "," and the Delete_Checker
            ' post.
            Assert.StartsWith(newText.Remove(newText.Length - 1) & ",{""id_str"":""Delete_Checker""", merged)
            ' The older-only post 2 comes last, then CRLF and "]". Post 1, which both archives
            ' have, is not repeated.
            Assert.EndsWith("}," & Post("2") & vbCrLf & "]", merged)
            Assert.DoesNotContain("NULL", merged)
            ' Months that the newer archive has, and its payload and user details files, replace
            ' the older ones byte for byte.
            For Each name In {"tweets\2013_02.js", "tweets\2013_03.js", "payload_details.js", "user_details.js"}
                Assert.Equal(ReadFile(newer, "data", "js", name), ReadFile(older, "data", "js", name))
            Next
            ' A month that only the older archive has is kept, and stays in the index.
            Assert.Equal(olderOnly, ReadFile(older, "data", "js", "tweets", "2012_12.js"))
            Dim index = ReadFile(newer, "data", "js", "tweet_index.js")
            ' The merged index is the newer index with the older-only month appended: unescaped
            ' slashes, its var_name, and tweet_count 0.
            Assert.Equal(index.Insert(index.Length - 1, "," & vbLf & "{""file_name"":""data/js/tweets/2012_12.js"",""var_name"":""tweets_2012_12"",""tweet_count"":0}" & vbLf), ReadFile(older, "data", "js", "tweet_index.js"))

            ' The merged archive analyses: its posts up to the marker are read.
            File.WriteAllText(Path.Combine(older, "data", "js", "tweets", "2013_01.js"), merged.Replace(Post("2"), Post("2", "http://127.0.0.1:9/media/gone.jpg")))
            Run(form, "aranalzeToolStripMenuItem", Res("Done"))
            Assert.DoesNotContain("gone.jpg", ReadFile(older, "data", "imgurl", "2013_01.js.dat"))
        End Using
    End Sub

    <Fact>
    Public Sub AFullRunWithASecondFolderAsksWhetherToMergeFirst()
        Using server As New ImageServer
            Dim older = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2013_01", {Post("1", server.BaseUrl & "media/a.jpg")}}})
            Dim newer = MakeArchive(NewDir(), New Dictionary(Of String, String()) From {{"2013_01", {Post("1", server.BaseUrl & "media/a.jpg")}}, {"2013_02", {Post("2")}}})
            ' The three queued answers are taken by the three split-button runs below, in order.
            Using form = ShowMainForm(DialogResult.Cancel, DialogResult.No, DialogResult.Yes)
                Dim split = Find(Of Button)(form, "buttonex1")
                Dim label = Find(Of Label)(form, "Label1")
                Dim bar = Find(Of ixnono.mb.ProgressBarEx)(form, "ProgressBarEx1")
                Find(Of TextBox)(form, "textBoxEx1").Text = older
                Find(Of TextBox)(form, "TextBoxEx2").Text = newer
                split.PerformClick()
                ' Cancel aborts the whole run: no progress text and no imgurl folder.
                Assert.Equal("", label.Text)
                Assert.False(Directory.Exists(Path.Combine(older, "data", "imgurl")))

                split.PerformClick()
                WaitForEnd(form, Res("Done"), 2)
                Assert.Equal({520, 520}, {bar.Value, bar.Maximum})
                ' Answering No runs everything without merging, so the newer 2013_02 month is not
                ' copied into the older archive.
                Assert.False(File.Exists(Path.Combine(older, "data", "js", "tweets", "2013_02.js")))

                label.Text = ""
                split.PerformClick()
                WaitForEnd(form, Res("Done"), 3)
                ' Answering Yes merges first. The bar's total grows, and the merged 2013_02 month
                ' reaches the rewritten tweets2 folder.
                Assert.Equal({620, 620}, {bar.Value, bar.Maximum})
                Assert.True(File.Exists(Path.Combine(older, "data", "js", "tweets2", "2013_02.js")))
                Assert.Equal(3, Boxes.Texts.Count)
                ' Each of the three runs asked the merge question, and nothing else was shown.
                Assert.All(Boxes.Texts, Sub(text) Assert.StartsWith(Res("FullWithMigrade"), text))
            End Using
        End Using
    End Sub
End Class
