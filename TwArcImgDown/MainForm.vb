' Downloads the images referenced by a tweet archive folder and writes copies of its pages that
' point at the local files, all driven from one form through a chain of BackgroundWorker stages.
' Analysis (BackgroundWorker1) or cached-list loading (BackgroundWorker3) produces an array of
' image URLs. DoDownload hands that array to the download worker (BackgroundWorker2), whose
' completion starts the page-rewrite worker (BackgroundWorker4). An optional merge worker
' (BackgroundWorker5) can run first to fold a second archive folder into the first. The
' RunWorkerCompleted handlers start each next stage, and all stages draw on one progress bar: its
' Maximum is set by the menu entry, and the AddProgress field carries the share already used by
' finished stages.
Imports System.Drawing.SystemFonts
Imports ixnono.enc
Imports ixnono.mb
Imports ixnono.mb.sharedclass
Imports System.Windows.Forms
Imports System.Net

Public Class MainForm
    ''' <summary>
    ''' When True, the completion handlers of the merge and analysis workers start the next stage
    ''' instead of reporting Done; each menu entry sets it before starting.
    ''' </summary>
    Dim fullmode As Boolean = False

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        Me.InitializeComponent()

        ' MessageBoxFont comes from the imported System.Drawing.SystemFonts, so the form's
        ' controls take the system message box font unless they set their own.
        Me.Font = MessageBoxFont

    End Sub

    ''' <summary>
    ''' Opens the folder dialog on the path already typed and uses the text box's cue banner as the
    ''' dialog's description; the text changes only on OK. Button3Click does the same for the second
    ''' folder box.
    ''' </summary>
    Public Sub Button1Click(sender As Object, e As EventArgs) Handles button1.Click
        folderBrowserDialog1.Description = textBoxEx1.CueBanner
        folderBrowserDialog1.SelectedPath = textBoxEx1.Text
        If folderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            textBoxEx1.Text = folderBrowserDialog1.SelectedPath
        End If
    End Sub

    Public Sub Button3Click(sender As Object, e As EventArgs) Handles Button3.Click
        folderBrowserDialog1.Description = TextBoxEx2.CueBanner
        folderBrowserDialog1.SelectedPath = TextBoxEx2.Text
        If folderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBoxEx2.Text = folderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Shared by both folder boxes: only file-system drops are accepted, shown as a copy, and any
    ''' other data is refused so DragDrop is not raised for it.
    ''' </summary>
    Public Sub TextBoxEx1DragEnter(sender As Object, e As DragEventArgs) Handles textBoxEx1.DragEnter, TextBoxEx2.DragEnter
        If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Only the first dropped path is used, and it is not checked here; whether it is a directory
    ''' is tested when a stage is started.
    ''' </summary>
    Public Sub TextBoxEx1DragDrop(sender As Object, e As DragEventArgs) Handles textBoxEx1.DragDrop
        Dim file() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        textBoxEx1.Text = file(0)
    End Sub

    Public Sub TextBoxEx2DragDrop(sender As Object, e As DragEventArgs) Handles TextBoxEx2.DragDrop
        Dim file() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        TextBoxEx2.Text = file(0)
    End Sub

    ''' <summary>
    ''' Written at the start of every cached URL list in data\imgurl, together with the tweet file's
    ''' hash; changing it makes Analyze treat every existing list as stale and rebuild it.
    ''' </summary>
    Const VersionString As String = "V0002"

    Public Sub MainFormShown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim smas As New MenuStripAnimation(Me)
        smas.Uan = True
        smas.UseN = True
    End Sub

    ''' <summary>
    ''' Same action as the Full menu entry.
    ''' </summary>
    Public Sub Buttonex1Click(sender As Object, e As EventArgs) Handles buttonex1.Click
        FullToolStripMenuItemClick(sender, e)
    End Sub

    ''' <summary>
    ''' Full run: analyze, download, then rewrite the pages. The bar maximum is the sum of the stage
    ''' shares, 100 for analysis plus 400 for downloading plus 20 for rewriting, giving 520, or 620
    ''' when the merge stage adds another 100 in front.
    ''' </summary>
    Public Sub FullToolStripMenuItemClick(sender As Object, e As EventArgs) Handles fullToolStripMenuItem.Click
        fullmode = True
        If TextBoxEx2.Text <> "" Then
            ' A filled second folder triggers a Yes/No/Cancel prompt: Yes merges it first, No
            ' continues with the plain full run below, and Cancel starts nothing.
            Dim msgres As DialogResult = msgboxex(My.Resources.FullWithMigrade, My.Resources.FullWithMigrade_body, Me.Text, MessageBoxIcon.None, MessageBoxButtons.YesNoCancel)
            If msgres = DialogResult.Yes Then
                ProgressBarEx1.Maximum = 620
                AddProgress = 0
                StartMigrade()
                Return
            ElseIf msgres = DialogResult.Cancel Then
                Return
            End If
        End If
        ProgressBarEx1.Maximum = 520
        AddProgress = 0
        StartAnalyze()
    End Sub

    ''' <summary>
    ''' Analysis only: fullmode False stops the chain after BackgroundWorker1, so the bar needs only
    ''' its 100 units.
    ''' </summary>
    Public Sub AranalzeToolStripMenuItemClick(sender As Object, e As EventArgs) Handles aranalzeToolStripMenuItem.Click
        fullmode = False
        ProgressBarEx1.Maximum = 100
        AddProgress = 0
        StartAnalyze()
    End Sub

    ''' <summary>
    ''' Skips analysis and loads the URL lists already cached in data\imgurl. Loading takes 10 units
    ''' of the bar, then 400 for download and 20 for rewriting make 430.
    ''' </summary>
    Public Sub DownloadToolStripMenuItemClick(sender As Object, e As EventArgs) Handles downloadToolStripMenuItem.Click
        fullmode = True
        ProgressBarEx1.Maximum = 430
        AddProgress = 0
        StartDataLoad()
    End Sub

    ''' <summary>
    ''' Validates the archive folder before starting analysis on BackgroundWorker1; each failed
    ''' check shows a message and returns with nothing started.
    ''' </summary>
    Public Sub StartAnalyze()
        If Not My.Computer.FileSystem.DirectoryExists(textBoxEx1.Text) Then
            msgboxex(My.Resources.DirNotFound, My.Resources.DirNotFoundMsg, "", MessageBoxIcon.Exclamation)
            Return
        End If
        If Not My.Computer.FileSystem.DirectoryExists(textBoxEx1.Text & "\data\js\tweets") Then
            msgboxex(My.Resources.DirNotTweets, My.Resources.DirNotTweetsMsg, "", MessageBoxIcon.Exclamation)
            Return
        End If
        ' Together with the next check, refuses any OS version below 6.2, meaning major below 6,
        ' or major 6 with minor 0 or 1.
        If Environment.OSVersion.Version.Major < 6 Then
            msgboxex(My.Resources.NotSupportdOS, My.Resources.NotSupportdOSMsg, "", MessageBoxIcon.Hand)
            Return
        End If
        If Environment.OSVersion.Version.Major = 6 And Environment.OSVersion.Version.Minor < 2 Then
            msgboxex(My.Resources.NotSupportdOS, My.Resources.NotSupportdOSMsg, "", MessageBoxIcon.Hand)
            Return
        End If

        ' Inputs stay disabled until DoneProess runs at the end or failure of the chain, so the
        ' paths cannot change while workers use them.
        textBoxEx1.Enabled = False
        button1.Enabled = False
        buttonex1.Enabled = False
        TextBoxEx2.Enabled = False
        Button3.Enabled = False
        BackgroundWorker1.RunWorkerAsync(textBoxEx1.Text)
    End Sub

    ''' <summary>
    ''' Unlike StartAnalyze, there is no tweets folder or OS check here; only the cache folder
    ''' written by Analyze is required.
    ''' </summary>
    Public Sub StartDataLoad()
        If Not My.Computer.FileSystem.DirectoryExists(textBoxEx1.Text) Then
            msgboxex(My.Resources.DirNotFound, My.Resources.DirNotFoundMsg, "", MessageBoxIcon.Exclamation)
            Return
        End If
        If Not My.Computer.FileSystem.DirectoryExists(textBoxEx1.Text & "\data\imgurl") Then
            msgboxex(My.Resources.DirNotDownloadDatas, My.Resources.DirNotDownloadDatasMsg, "", MessageBoxIcon.Exclamation)
            Return
        End If

        textBoxEx1.Enabled = False
        button1.Enabled = False
        buttonex1.Enabled = False
        TextBoxEx2.Enabled = False
        Button3.Enabled = False
        BackgroundWorker3.RunWorkerAsync(textBoxEx1.Text)
    End Sub

    ''' <summary>
    ''' Runs on BackgroundWorker1's thread and returns the image URLs for the archive in tweet-file
    ''' order. For each tweet file it reuses the list cached in data\imgurl\&lt;name&gt;.dat when
    ''' that file still starts with VersionString and the tweet file's SHA-1 hash. Otherwise it
    ''' parses the tweet file and rewrites the cache. A missing tweets folder gives an empty array.
    ''' </summary>
    Public Function Analyze(dir As String) As String()

        Dim TweetLoader As New TwArcImgDown_wl.AnalyzeTweetArchive


        Dim files As Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim DonwLoadurl As New Collections.Generic.LinkedList(Of String)
        Dim data As String = ""
        Dim urls() As String
        Dim prog As String = ""
        Dim prosdata As New AnalyzeProessData
        If My.Computer.FileSystem.DirectoryExists(dir & "\data\js\tweets") Then
            files = My.Computer.FileSystem.GetFiles(dir & "\data\js\tweets")
            prosdata.ProessState = AnalyzeProess.Prosessing
            prosdata.AllFile = files.Count
            ' Reporting 0 first lets the label show zero of the total files before the first file
            ' is done.
            BackgroundWorker1.ReportProgress(0, prosdata)
            Dim filecount As Integer = 0
            For Each filename In files
                Dim nodwd As Boolean = False
                If My.Computer.FileSystem.FileExists(dir & "\data\imgurl\" & IO.Path.GetFileName(filename) & ".dat") Then
                    prog = My.Computer.FileSystem.ReadAllText(dir & "\data\imgurl\" & IO.Path.GetFileName(filename) & ".dat")
                    ' The check is a prefix match on the whole cache text, so a tweet file edited
                    ' since its list was cached gets a different hash and is parsed again.
                    If prog.StartsWith(VersionString & GetSHA1Hashf(filename)) Then
                        nodwd = True
                    End If
                End If
                If Not nodwd Then
                    ' Cache layout: one header line of VersionString plus the hash, then one URL
                    ' per line, each ended by CRLF.
                    prog = VersionString & GetSHA1Hashf(filename) & vbCrLf
                    data = My.Computer.FileSystem.ReadAllText(filename)
                    ' Drops everything before the first line feed of the tweet file and wraps the
                    ' rest as the value of a "tweets" property, so LoadJSONData receives a single
                    ' JSON object.
                    data = data.Remove(0, data.IndexOf(vbLf))
                    data = "{""tweets"":" & data & "}"
                    TweetLoader.LoadJSONData(data)
                    urls = TweetLoader.GetImageUrls()
                    ' URLs are not de-duplicated here; a repeated URL reaches the download loop
                    ' again, where the FileExists check skips it once its file has been saved.
                    For Each url In urls
                        DonwLoadurl.AddLast(url)
                        prog &= url & vbCrLf
                    Next
                    If Not My.Computer.FileSystem.DirectoryExists(dir & "\data\imgurl") Then
                        My.Computer.FileSystem.CreateDirectory(dir & "\data\imgurl")
                    End If
                    My.Computer.FileSystem.WriteAllText(dir & "\data\imgurl\" & IO.Path.GetFileName(filename) & ".dat", prog, False)
                Else
                    ' Removes the header line through its line feed, leaving only the URL lines.
                    prog = prog.Remove(0, prog.IndexOf(vbLf) + 1)
                    ' Splitting on the characters of vbCrLf treats CR and LF each as a separator,
                    ' so "a" CRLF "b" CRLF yields "a", "", "b", "", ""; the empty pieces are
                    ' dropped below.
                    urls = prog.Split(vbCrLf.ToCharArray)
                    For Each url In urls
                        If url <> "" Then
                            DonwLoadurl.AddLast(url)
                        End If
                    Next
                End If
                filecount += 1
                prosdata.DoneFile = filecount
                ' VB's / divides as floating point and the result is rounded to an Integer for
                ' ReportProgress; for example, 1 of 3 files gives 33.33 and reports 33.
                BackgroundWorker1.ReportProgress(filecount / files.Count * 100, prosdata)
            Next
        End If
        ' With no URLs the upper bound is -1, which gives an empty array rather than an error; the
        ' list is copied node by node in order.
        Dim lurls(DonwLoadurl.Count - 1) As String
        Dim tmpurl As LinkedListNode(Of String) = DonwLoadurl.First
        For i As Integer = 0 To DonwLoadurl.Count - 1
            lurls(i) = tmpurl.Value
            tmpurl = tmpurl.Next
        Next
        Return lurls
    End Function

    ''' <summary>
    ''' Runs on BackgroundWorker3's thread and rebuilds the URL list from every file in data\imgurl
    ''' alone, dropping each header line without comparing its hash against any tweet file.
    ''' </summary>
    Public Function DataLoad(dir As String) As String()

        Dim TweetLoader As New TwArcImgDown_wl.AnalyzeTweetArchive


        Dim files As Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim DonwLoadurl As New Collections.Generic.LinkedList(Of String)
        Dim urls() As String
        Dim prog As String = ""
        Dim prosdata As New AnalyzeProessData
        If My.Computer.FileSystem.DirectoryExists(dir & "\data\imgurl") Then
            files = My.Computer.FileSystem.GetFiles(dir & "\data\imgurl")
            prosdata.ProessState = AnalyzeProess.Prosessing
            prosdata.AllFile = files.Count
            BackgroundWorker3.ReportProgress(0, prosdata)
            Dim filecount As Integer = 0
            For Each filename In files
                prog = My.Computer.FileSystem.ReadAllText(filename)
                prog = prog.Remove(0, prog.IndexOf(vbLf) + 1)
                urls = prog.Split(vbCrLf.ToCharArray)
                For Each url In urls
                    If url <> "" Then
                        DonwLoadurl.AddLast(url)
                    End If
                Next
                filecount += 1
                prosdata.DoneFile = filecount
                BackgroundWorker3.ReportProgress(filecount / files.Count * 100, prosdata)
            Next
        End If
        Dim lurls(DonwLoadurl.Count - 1) As String
        Dim tmpurl As LinkedListNode(Of String) = DonwLoadurl.First
        For i As Integer = 0 To DonwLoadurl.Count - 1
            lurls(i) = tmpurl.Value
            tmpurl = tmpurl.Next
        Next
        Return lurls
    End Function

    ''' <summary>
    ''' The folder path passed to RunWorkerAsync arrives as e.Argument; the array set as e.Result is
    ''' read back in RunWorkerCompleted.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        e.Result = Analyze(e.Argument)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. The Initing state switches the bar to marquee; any other state picks
    ''' the bar's colour state and shows the done and total file counts in the label.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Dim state As AnalyzeProessData = e.UserState
        If state.ProessState = AnalyzeProess.Initing Then
            ProgressBarEx1.Style = ProgressBarStyle.Marquee
        Else
            ProgressBarEx1.Style = ProgressBarStyle.Continuous
            If state.ProessState = AnalyzeProess.Paused Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Pausing
            ElseIf state.ProessState = AnalyzeProess.Errord Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            Else
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Normal
            End If
            Label1.Text = String.Format(My.Resources.Analyzeing, state.DoneFile, state.AllFile)
        End If
        ' In a full run with merge, AddProgress is 100 here, so analysis moves the bar from 100 to
        ' 200; otherwise it moves from 0 to 100.
        ProgressBarEx1.Value = AddProgress + e.ProgressPercentage
        UpdateProgress()
    End Sub

    ''' <summary>
    ''' Mirrors the bar onto the window's taskbar button: marquee becomes Indeterminate, otherwise
    ''' the bar's state is mapped to the matching TaskBarState, and then the value and maximum are
    ''' passed on.
    ''' </summary>
    Public Sub UpdateProgress()
        If ProgressBarEx1.Style = ProgressBarStyle.Marquee Then
            SetTaskProgressStare(Me, TaskBarState.Indeterminate)
        Else
            Select Case ProgressBarEx1.State
                Case BarState.Normal
                    SetTaskProgressStare(Me, TaskBarState.Normal)
                Case BarState.Pausing
                    SetTaskProgressStare(Me, TaskBarState.Paused)
                Case BarState.Danger
                    SetTaskProgressStare(Me, TaskBarState.ErrorState)
            End Select
        End If
        SetTaskProgressValue(Me, CType(ProgressBarEx1.Value, ULong), CType(ProgressBarEx1.Maximum, ULong))
    End Sub


    ''' <summary>
    ''' Bar units used by stages already completed in the current run; the next stage's progress is
    ''' drawn on top of it. Each start entry resets it to 0 except the merge menu entry, whose
    ''' progress handler does not read it.
    ''' </summary>
    Dim AddProgress As Integer

    ''' <summary>
    ''' An error ends the chain: the message is shown, the bar turns to the danger state and the
    ''' inputs are re-enabled.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            msgboxex(My.Resources.AnalyzeError, e.Error.Message, "", System.Windows.Forms.MessageBoxIcon.Hand)
            ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            UpdateProgress()
            DoneProess()
            Return
        End If
        ' In a full run, analysis has used its 100 units and the URL array goes straight to
        ' DoDownload; otherwise the run stops here.
        If fullmode Then
            AddProgress += 100
            DoDownload(CType(e.Result, String()), textBoxEx1.Text)
        Else
            Label1.Text = My.Resources.Done
            DoneProess()
        End If
    End Sub

    ''' <summary>
    ''' Restores the idle form, with inputs enabled and the cancel button hidden; called wherever
    ''' the chain ends, whether done, failed or cancelled.
    ''' </summary>
    Public Sub DoneProess()
        buttonex1.Enabled = True
        Button2.Visible = False
        textBoxEx1.Enabled = True
        button1.Enabled = True
        TextBoxEx2.Enabled = True
        Button3.Enabled = True
    End Sub

    ''' <summary>
    ''' Only the download worker is asked to cancel. The button is disabled to mark the request, and
    ''' DoDownload enables it again for the next run.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        BackgroundWorker2.CancelAsync()
        Button2.Enabled = False
    End Sub

    Private Sub BackgroundWorker3_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker3.DoWork
        e.Result = DataLoad(e.Argument)
    End Sub

    ''' <summary>
    ''' Same state handling as the other progress handlers, with the data-loading label text.
    ''' </summary>
    Private Sub BackgroundWorker3_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker3.ProgressChanged
        Dim state As AnalyzeProessData = e.UserState
        If state.ProessState = AnalyzeProess.Initing Then
            ProgressBarEx1.Style = ProgressBarStyle.Marquee
        Else
            ProgressBarEx1.Style = ProgressBarStyle.Continuous
            If state.ProessState = AnalyzeProess.Paused Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Pausing
            ElseIf state.ProessState = AnalyzeProess.Errord Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            Else
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Normal
            End If
            Label1.Text = String.Format(My.Resources.DataLoading, state.DoneFile, state.AllFile)
        End If
        ' Data loading is given 10 units: a percentage of 0 to 100 divided by 10 puts the bar
        ' between 0 and 10, and the completion handler then adds those 10 to AddProgress.
        ProgressBarEx1.Value = e.ProgressPercentage / 10
        UpdateProgress()
    End Sub

    Private Sub BackgroundWorker3_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker3.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            msgboxex(My.Resources.DataLoadError, e.Error.Message, "", System.Windows.Forms.MessageBoxIcon.Hand)
            ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            UpdateProgress()
            DoneProess()
            Return
        End If
        ' Data loading's 10 units are counted as done before the download begins, matching the 430
        ' maximum set by DownloadToolStripMenuItemClick.
        AddProgress += 10
        DoDownload(CType(e.Result, String()), textBoxEx1.Text)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread between stages. It checks the connection and then starts
    ''' BackgroundWorker2 with the URLs and the archive folder; a refusal goes through Canceled so
    ''' the form is restored.
    ''' </summary>
    Public Sub DoDownload(urls As String(), dir As String)
        ' With no connection the download is abandoned, unless Shift is held when the message is
        ' dismissed, which lets the download be tried anyway.
        If Not ixnono.w8r.SharedClass.isInternetConnected Then
            msgboxex(My.Resources.NotInternet, My.Resources.NotInternetMsg, "")
            If Not My.Computer.Keyboard.ShiftKeyDown Then
                Canceled()
                Return
            End If
        End If
        ' On a metered connection the user must answer Yes to continue.
        If ixnono.w8r.SharedClass.isMeteredInternetConnections Then
            If msgboxex(My.Resources.MeteredInternetConnections, My.Resources.MeteredInternetConnectionsMsg, "", MessageBoxIcon.Exclamation, MessageBoxButtons.YesNo) = DialogResult.No Then
                Canceled()
                Return
            End If
        End If
        Dim DownloadParamater As DownloadParamater
        DownloadParamater.Dir = dir
        DownloadParamater.Urls = urls
        ' The cancel button is shown only while the download runs; DoneProess or the completion
        ' handler hides it again.
        Button2.Enabled = True
        Button2.Visible = True
        BackgroundWorker2.RunWorkerAsync(DownloadParamater)
    End Sub

    ''' <summary>
    ''' Runs on BackgroundWorker2's thread and downloads five variants of each URL into data\img,
    ''' one at a time with a single WebClient. Each download is started asynchronously and then
    ''' waited on by polling bw2_endFlg, which wcEnd sets, so progress can be reported and
    ''' cancellation checked while it runs. Failures are collected as text and written to dwlog.log
    ''' once, at the end or on cancel.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Dim wc As WebClient = New WebClient()
        AddHandler wc.DownloadProgressChanged, AddressOf wcStep
        AddHandler wc.DownloadFileCompleted, AddressOf wcEnd

        Dim data As DownloadParamater = CType(e.Argument, DownloadParamater)

        Dim urls() As String = data.Urls
        ' The empty entry is the URL as given, saved under its own file name. The other entries
        ' are requested with ":" and the size name appended, and saved with "_" and the size name
        ' before the extension.
        Dim sizes() As String = {"", "large", "small", "thumb", "orig"}
        Dim prosdata As New DownloadProessData
        Dim errdata As String = ""
        ' Five variants per URL, so 10 URLs make 50 files; the total and the running count are
        ' fields so that wcStep can read them.
        bw2_Files = urls.Length * sizes.Length
        bw2_Current = 0
        If Not My.Computer.FileSystem.DirectoryExists(data.Dir & "\data\img") Then
            My.Computer.FileSystem.CreateDirectory(data.Dir & "\data\img")
        End If
        ' Poll interval in milliseconds for the wait loops below.
        Dim lastDw As Integer = 5
        Dim url As String
        Dim size As String
        For Each url In urls
            For Each size In sizes
                prosdata.AllFile = bw2_Files
                prosdata.DoneFile = bw2_Current
                prosdata.doneSize = -1
                prosdata.fileSize = -1
                prosdata.ProessState = AnalyzeProess.Prosessing
                ' Passing -1 as both sizes makes the progress handler show the label with counts
                ' only.
                BackgroundWorker2.ReportProgress(bw2_Current / bw2_Files * 100, prosdata)
                ' Must be False before each download starts; otherwise the wait loop would exit at
                ' once on the previous download's flag.
                bw2_endFlg = False
                Dim uri As New System.Uri(url)
                Dim saveurl As String
                If size = "" Then
                    saveurl = data.Dir & "\data\img\" & uri.AbsolutePath.Remove(0, uri.AbsolutePath.LastIndexOf("/"c) + 1)
                Else
                    saveurl = data.Dir & "\data\img\" & uri.AbsolutePath.Remove(0, uri.AbsolutePath.LastIndexOf("/"c) + 1)
                    ' For a url ending in /media/abc.jpg and size "large", this saves
                    ' data\img\abc_large.jpg from the same URL with ":large" appended; the file
                    ' name is the last segment of the URL's path.
                    saveurl = saveurl.Insert(saveurl.LastIndexOf("."c), "_" & size)
                    uri = New System.Uri(url & ":" & size)
                End If
                ' Files already on disk are skipped, so a run that stopped partway resumes with
                ' the files still missing.
                If Not My.Computer.FileSystem.FileExists(saveurl) Then
                    ' At most five attempts per file; only non-protocol web errors lead to another
                    ' attempt.
                    For i As Integer = 1 To 5
                        lastDw = 5
                        wc.DownloadFileAsync(uri, saveurl)
                        ' Waits for wcEnd; the sleep starts at 5 ms and grows by 2 ms per pass up
                        ' to 25 ms.
                        While Not bw2_endFlg
                            System.Threading.Thread.Sleep(lastDw)
                            If lastDw < 25 Then lastDw += 2
                            ' Cancellation is checked on every pass, so a running download is
                            ' stopped without waiting for it to finish.
                            If BackgroundWorker2.CancellationPending Then
                                e.Cancel = True
                                wc.CancelAsync()
                                ' The partly written file is deleted, once the cancelled download
                                ' has closed it, so that a later run's FileExists check does not
                                ' take it as finished.
                                While Not bw2_endFlg
                                    System.Threading.Thread.Sleep(lastDw)
                                End While
                                If My.Computer.FileSystem.FileExists(saveurl) Then
                                    My.Computer.FileSystem.DeleteFile(saveurl)
                                End If
                                If errdata <> "" Then
                                    WriteErrorLog(errdata, data.Dir)
                                End If
                                RemoveHandler wc.DownloadProgressChanged, AddressOf wcStep
                                RemoveHandler wc.DownloadFileCompleted, AddressOf wcEnd
                                Return
                            End If
                        End While
                        ' An error of Nothing means the file was saved, so the attempt loop ends.
                        If bw2_err Is Nothing Then
                            Exit For
                        Else
                            ' A failed download may still have left a file, which a later run
                            ' would otherwise skip as complete.
                            If My.Computer.FileSystem.FileExists(saveurl) Then
                                My.Computer.FileSystem.DeleteFile(saveurl)
                            End If
                            ' The type name is compared as a string, so only an exception whose
                            ' type is exactly WebException is examined. Anything else is rethrown,
                            ' ends the worker with an error and is reported by
                            ' BackgroundWorker2_RunWorkerCompleted.
                            If bw2_err.GetType.ToString = "System.Net.WebException" Then
                                Dim er As System.Net.WebException = bw2_err
                                If er.Status = WebExceptionStatus.ProtocolError Then
                                    ' An HTTP error status is logged once and no further attempts
                                    ' are made; a line reads as the URI, " : ", the numeric status
                                    ' code and its description, for example 404 Not Found.
                                    errdata &= String.Format("{0} : {1} {2}", uri.ToString, CInt(CType(er.Response, System.Net.HttpWebResponse).StatusCode), CType(er.Response, System.Net.HttpWebResponse).StatusDescription) & vbCrLf
                                    Exit For
                                Else
                                    ' Any other web error clears the flag so that the next
                                    ' attempt's wait loop works, and the attempt loop goes round
                                    ' again.
                                    bw2_endFlg = False
                                End If
                            Else
                                Throw bw2_err
                            End If
                        End If
                    Next
                    ' The flag is still False only when all five attempts ended in non-protocol
                    ' web errors, because success and protocol errors leave the loop with it True;
                    ' such files get a RetryErr line.
                    If Not bw2_endFlg Then
                        errdata &= String.Format("{0} : RetryErr", uri.ToString) & vbCrLf
                    End If
                End If
                bw2_Current += 1
            Next
            ' Also checked after each URL's variants, because when every file already exists no
            ' wait loop runs to notice the request.
            If BackgroundWorker2.CancellationPending Then
                e.Cancel = True
                If errdata <> "" Then
                    WriteErrorLog(errdata, data.Dir)
                End If
                Return
            End If
        Next
        prosdata.AllFile = bw2_Files
        prosdata.DoneFile = bw2_Current
        prosdata.doneSize = -1
        prosdata.fileSize = -1
        prosdata.ProessState = AnalyzeProess.Prosessing
        ' The final report reaches 100 even with no URLs, where bw2_Files is 0 and the division
        ' would not give a number.
        BackgroundWorker2.ReportProgress(If(bw2_Files = 0, 100, bw2_Current / bw2_Files * 100), prosdata)
        If errdata <> "" Then
            WriteErrorLog(errdata, data.Dir)
        End If
        RemoveHandler wc.DownloadProgressChanged, AddressOf wcStep
        RemoveHandler wc.DownloadFileCompleted, AddressOf wcEnd
        Return
    End Sub

    ''' <summary>
    ''' Appends the collected lines, headed by the current date and time, to dwlog.log in the
    ''' archive folder, creating the file on first use.
    ''' </summary>
    Private Sub WriteErrorLog(log As String, dir As String)
        Dim lg As String = Date.Now.ToString & vbCrLf & log
        If My.Computer.FileSystem.FileExists(dir & "\dwlog.log") Then
            My.Computer.FileSystem.WriteAllText(dir & "\dwlog.log", lg, True)
        Else
            My.Computer.FileSystem.WriteAllText(dir & "\dwlog.log", lg, False)
        End If
    End Sub

    ''' <summary>
    ''' Shared with wcStep, which runs outside DoWork while a download is in progress.
    ''' </summary>
    Dim bw2_Files As Integer
    Dim bw2_Current As Integer

    ''' <summary>
    ''' Raised by the WebClient during a download. It reports the finished-file share plus the
    ''' current file's share, so the bar moves within a single file.
    ''' </summary>
    Private Sub wcStep(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        Dim DPD As DownloadProessData
        DPD.AllFile = bw2_Files
        DPD.DoneFile = bw2_Current
        DPD.doneSize = e.BytesReceived
        DPD.fileSize = e.TotalBytesToReceive
        DPD.ProessState = AnalyzeProess.Prosessing
        ' For example, with 50 files, 5 done and the current file at 50%, this reports 10 + 1 = 11
        ' percent.
        BackgroundWorker2.ReportProgress(CInt(bw2_Current / bw2_Files * 100) + CInt(e.ProgressPercentage / bw2_Files), DPD)
    End Sub

    ''' <summary>
    ''' Handshake with the wait loop in BackgroundWorker2_DoWork: wcEnd stores the download's error,
    ''' Nothing on success, before setting the flag, and the loop reads the error only after it sees
    ''' the flag.
    ''' </summary>
    Dim bw2_endFlg As Boolean = False
    Dim bw2_err As Exception

    Private Sub wcEnd(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        bw2_err = e.Error
        bw2_endFlg = True
    End Sub

    ''' <summary>
    ''' An error or a cancel ends the chain. On success, the download's 400 units are added and the
    ''' page rewrite starts on BackgroundWorker4.
    ''' </summary>
    Private Sub BackgroundWorker2_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            msgboxex(My.Resources.DownloadError, e.Error.Message, "", System.Windows.Forms.MessageBoxIcon.Hand)
            ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            UpdateProgress()
            DoneProess()
            Return
        End If
        If e.Cancelled Then
            Canceled()
            Return
        End If
        Button2.Visible = False
        AddProgress += 400
        BackgroundWorker4.RunWorkerAsync(textBoxEx1.Text)
    End Sub

    ''' <summary>
    ''' Fills the bar to its maximum so the taskbar shows a finished bar, then restores the form.
    ''' </summary>
    Public Sub Canceled()
        Label1.Text = My.Resources.Canceled
        ProgressBarEx1.Value = ProgressBarEx1.Maximum
        UpdateProgress()
        DoneProess()
    End Sub

    ''' <summary>
    ''' Download sizes are shown only when the WebClient reports a known total; the per-file reports
    ''' from DoWork pass -1 and get the text with counts only.
    ''' </summary>
    Private Sub BackgroundWorker2_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker2.ProgressChanged
        Dim state As DownloadProessData = e.UserState
        If state.ProessState = AnalyzeProess.Initing Then
            ProgressBarEx1.Style = ProgressBarStyle.Marquee
        Else
            ProgressBarEx1.Style = ProgressBarStyle.Continuous
            If state.ProessState = AnalyzeProess.Paused Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Pausing
            ElseIf state.ProessState = AnalyzeProess.Errord Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            Else
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Normal
            End If
            If state.fileSize > 0 Then
                Label1.Text = String.Format(My.Resources.Downloading, state.DoneFile, state.AllFile, SizeToStr(state.fileSize), SizeToStr(state.doneSize))
            Else
                Label1.Text = String.Format(My.Resources.Downloading2, state.DoneFile, state.AllFile)
            End If
        End If
        ' Download is given 400 units: the percentage times 4 on top of AddProgress, so in a plain
        ' full run 100 + 50 × 4 = 300 of 520.
        ProgressBarEx1.Value = AddProgress + e.ProgressPercentage * 4
        UpdateProgress()
    End Sub

    ''' <summary>
    ''' Picks the unit so the number stays at about four digits at most: each threshold is 10000 of
    ''' the next smaller unit, and G4 keeps four significant digits. For example, 15,000,000 bytes
    ''' is below 10485760000 but not below 10240000, so 15000000 / 1048576 prints as "14.31MB".
    ''' </summary>
    Public Function SizeToStr(size As Int64) As String
        If size >= 10485760000 Then
            Return String.Format("{0:G4}GB", size / 1073741824)
        ElseIf size >= 10240000 Then
            Return String.Format("{0:G4}MB", size / 1048576)
        ElseIf size >= 10000 Then
            Return String.Format("{0:G4}kB", size / 1024)
        Else
            Return String.Format("{0}B", size)
        End If
    End Function

    ''' <summary>
    ''' Runs on BackgroundWorker4's thread and writes new copies of the archive's pages that point
    ''' at the downloaded images, leaving the originals unchanged. Tweet files go to
    ''' data\js\tweets2, the index to data\js\tweet_index2.js and the start page to index2.html,
    ''' each copy pointing at the next.
    ''' </summary>
    Private Sub BackgroundWorker4_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker4.DoWork
        Dim TLoader As New TwArcImgDown_wl.AnalyzeTweetArchive


        Dim files As Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim data As String = ""
        Dim prosdata As New AnalyzeProessData
        If Not My.Computer.FileSystem.DirectoryExists(e.Argument & "\data\js\tweets2") Then
            My.Computer.FileSystem.CreateDirectory(e.Argument & "\data\js\tweets2")
        End If

        If My.Computer.FileSystem.DirectoryExists(e.Argument & "\data\js\tweets") Then
            files = My.Computer.FileSystem.GetFiles(e.Argument & "\data\js\tweets")
            prosdata.ProessState = AnalyzeProess.Prosessing
            ' Two more steps than there are tweet files, for the index and the start page written
            ' after the loop.
            prosdata.AllFile = files.Count + 2
            BackgroundWorker4.ReportProgress(0, prosdata)
            Dim filecount As Integer = 0
            For Each filename In files
                data = My.Computer.FileSystem.ReadAllText(filename)
                ' Image URLs appear both with JSON-escaped slashes and plain, over http and https.
                ' All four forms become the relative data/img/ path, so a link to /media/abc.jpg
                ' points at data\img\abc.jpg, the file saved for the empty size entry.
                data = data.Replace("http:\/\/pbs.twimg.com\/media\/", "data\/img\/")
                data = data.Replace("https:\/\/pbs.twimg.com\/media\/", "data\/img\/")
                data = data.Replace("http://pbs.twimg.com/media/", "data\/img\/")
                data = data.Replace("https://pbs.twimg.com/media/", "data\/img\/")
                My.Computer.FileSystem.WriteAllText(e.Argument & "\data\js\tweets2\" & IO.Path.GetFileName(filename), data, False)
                filecount += 1
                prosdata.DoneFile = filecount
                BackgroundWorker4.ReportProgress(filecount / (files.Count + 2) * 100, prosdata)
            Next
        End If
        ' tweet_index.js and index.html are read whether or not the tweets folder existed; a
        ' missing one ends the worker with the error reported in
        ' BackgroundWorker4_RunWorkerCompleted.
        data = My.Computer.FileSystem.ReadAllText(e.Argument & "\data\js\tweet_index.js")
        data = data.Replace("data\/js\/tweets\/", "data\/js\/tweets2\/")
        My.Computer.FileSystem.WriteAllText(e.Argument & "\data\js\tweet_index2.js", data, False)
        ' For example, 10 tweet files make 12 steps; after the index copy, 11 of 12 gives 91.67,
        ' reported as 92.
        prosdata.DoneFile = prosdata.AllFile - 1
        BackgroundWorker4.ReportProgress(prosdata.DoneFile / prosdata.AllFile * 100, prosdata)
        data = My.Computer.FileSystem.ReadAllText(e.Argument & "\index.html")
        data = data.Replace("data/js/tweet_index.js", "data/js/tweet_index2.js")
        My.Computer.FileSystem.WriteAllText(e.Argument & "\index2.html", data, False)
        prosdata.DoneFile = prosdata.AllFile
        BackgroundWorker4.ReportProgress(100, prosdata)
    End Sub

    Private Sub BackgroundWorker4_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker4.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            msgboxex(My.Resources.FinnalyError, e.Error.Message, "", System.Windows.Forms.MessageBoxIcon.Hand)
            ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            UpdateProgress()
            DoneProess()
            Return
        End If
        Label1.Text = My.Resources.Done
        DoneProess()
    End Sub

    Private Sub BackgroundWorker4_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker4.ProgressChanged
        Dim state As AnalyzeProessData = e.UserState
        If state.ProessState = AnalyzeProess.Initing Then
            ProgressBarEx1.Style = ProgressBarStyle.Marquee
        Else
            ProgressBarEx1.Style = ProgressBarStyle.Continuous
            If state.ProessState = AnalyzeProess.Paused Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Pausing
            ElseIf state.ProessState = AnalyzeProess.Errord Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            Else
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Normal
            End If
            Label1.Text = String.Format(My.Resources.Finnalying, state.DoneFile, state.AllFile)
        End If
        ' Rewriting is given 20 units: the percentage divided by 5 on top of AddProgress, so a
        ' plain full run ends at 500 + 20 = 520.
        ProgressBarEx1.Value = AddProgress + CInt(e.ProgressPercentage / 5)
        UpdateProgress()
    End Sub

    ''' <summary>
    ''' Merge only: fullmode False stops the chain after BackgroundWorker5. AddProgress is not reset
    ''' here, and the merge progress handler does not use it.
    ''' </summary>
    Private Sub 結合ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 結合ToolStripMenuItem.Click
        fullmode = False
        ProgressBarEx1.Maximum = 100
        StartMigrade()
    End Sub

    ''' <summary>
    ''' Both folders must exist and contain data\js\tweets, and the same OS check as in StartAnalyze
    ''' must pass, before BackgroundWorker5 gets the two paths.
    ''' </summary>
    Private Sub StartMigrade()
        If Not My.Computer.FileSystem.DirectoryExists(textBoxEx1.Text) Then
            msgboxex(My.Resources.DirNotFound, My.Resources.DirNotFoundMsg, "", MessageBoxIcon.Exclamation)
            Return
        End If
        If Not My.Computer.FileSystem.DirectoryExists(textBoxEx1.Text & "\data\js\tweets") Then
            msgboxex(My.Resources.DirNotTweets, My.Resources.DirNotTweetsMsg, "", MessageBoxIcon.Exclamation)
            Return
        End If
        If Not My.Computer.FileSystem.DirectoryExists(TextBoxEx2.Text) Then
            msgboxex(My.Resources.DirNotFound, My.Resources.DirNotFoundMsg, "", MessageBoxIcon.Exclamation)
            Return
        End If
        If Not My.Computer.FileSystem.DirectoryExists(TextBoxEx2.Text & "\data\js\tweets") Then
            msgboxex(My.Resources.DirNotTweets, My.Resources.DirNotTweetsMsg, "", MessageBoxIcon.Exclamation)
            Return
        End If
        If Environment.OSVersion.Version.Major < 6 Then
            msgboxex(My.Resources.NotSupportdOS, My.Resources.NotSupportdOSMsg, "", MessageBoxIcon.Hand)
            Return
        End If
        If Environment.OSVersion.Version.Major = 6 And Environment.OSVersion.Version.Minor < 2 Then
            msgboxex(My.Resources.NotSupportdOS, My.Resources.NotSupportdOSMsg, "", MessageBoxIcon.Hand)
            Return
        End If

        textBoxEx1.Enabled = False
        button1.Enabled = False
        buttonex1.Enabled = False
        TextBoxEx2.Enabled = False
        Button3.Enabled = False
        BackgroundWorker5.RunWorkerAsync(New MigradeArgs(textBoxEx1.Text, TextBoxEx2.Text))
    End Sub

    ''' <summary>
    ''' Runs on BackgroundWorker5's thread and updates Outdir, the first folder, with the contents
    ''' of Newdir, the second. It builds the union of tweet file names from both archives and merges
    ''' or copies each one. It then takes the detail files from Newdir and writes a tweet index
    ''' combined by migradeTweetIndex.
    ''' </summary>
    Public Sub Migrade(Outdir As String, Newdir As String)
        Dim TLoader As New TwArcImgDown_wl.AnalyzeTweetArchive


        Dim data As String = ""
        Dim addtext As String = ""
        Dim prosdata As AnalyzeProessData
        If My.Computer.FileSystem.DirectoryExists(Outdir & "\data\js\tweets") And My.Computer.FileSystem.DirectoryExists(Newdir & "\data\js\tweets") Then
            Dim outfiles As Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Outdir & "\data\js\tweets")
            Dim Newfiles As Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Newdir & "\data\js\tweets")
            ' Names from Outdir come first, then names that only Newdir has, so each name is
            ' processed once.
            Dim Comfile As New Collections.ObjectModel.Collection(Of String)
            For Each outnam In outfiles
                Comfile.Add(IO.Path.GetFileName(outnam))
            Next
            For Each Newnam In Newfiles
                If Not Comfile.Contains(IO.Path.GetFileName(Newnam)) Then Comfile.Add(IO.Path.GetFileName(Newnam))
            Next
            prosdata.ProessState = AnalyzeProess.Prosessing
            prosdata.AllFile = Comfile.Count
            BackgroundWorker5.ReportProgress(0, prosdata)
            Dim filecount As Integer = 0
            For Each filenam In Comfile
                Dim filename As String = Outdir & "\data\js\tweets\" & filenam
                ' For names present in both archives, the newer file's content is written over
                ' the older file. Entries that returnNotFondJSONData reports for the older file
                ' are appended, and an empty result adds nothing. A name only the older archive has
                ' is left as it is.
                If My.Computer.FileSystem.FileExists(Outdir & "\data\js\tweets\" & filenam) And My.Computer.FileSystem.FileExists(Newdir & "\data\js\tweets\" & filenam) Then
                    data = My.Computer.FileSystem.ReadAllText(Newdir & "\data\js\tweets\" & filenam)
                    ' Its last-write time fills the NULLDATE placeholder in long-date form and
                    ' NULLTIMEDATE in sortable form within the Tweets_Deleted_JSON resource text.
                    Dim fti As New System.IO.FileInfo(Newdir & "\data\js\tweets\")
                    ' Same header-dropping and wrapping as in Analyze, so the newer file's tweets
                    ' are loaded before the older file is compared against them.
                    TLoader.LoadJSONData("{""tweets"":" & data.Remove(0, data.IndexOf(vbLf)) & "}")
                    Dim outdata As String = My.Computer.FileSystem.ReadAllText(filename)
                    addtext = TLoader.returnNotFondJSONData("{""tweets"":" & outdata.Remove(0, outdata.IndexOf(vbLf)) & "}")
                    If addtext.Length > 0 Then
                        ' The inserted text goes in just before the last character of the newer
                        ' file's content.
                        data = data.Insert(data.Length - 1, My.Resources.Tweets_Deleted_JSON.Replace("NULLDATE", fti.LastWriteTime.ToString("D")).Replace("NULLTIMEDATE", fti.LastWriteTimeUtc.ToString("s")) & addtext)
                    End If
                    My.Computer.FileSystem.WriteAllText(filename, data, False)
                Else
                    If My.Computer.FileSystem.FileExists(Newdir & "\data\js\tweets\" & filenam) Then
                        My.Computer.FileSystem.CopyFile(Newdir & "\data\js\tweets\" & filenam, filename, True)
                    End If
                End If
                filecount += 1
                prosdata.DoneFile = filecount
                BackgroundWorker5.ReportProgress(filecount / Comfile.Count * 100, prosdata)
            Next
        End If
        ' These files and the index are handled even when the tweets folders were missing, and
        ' they must exist in Newdir; a missing one ends the worker with an error.
        My.Computer.FileSystem.CopyFile(Newdir & "\data\js\payload_details.js", Outdir & "\data\js\payload_details.js", True)
        My.Computer.FileSystem.CopyFile(Newdir & "\data\js\user_details.js", Outdir & "\data\js\user_details.js", True)
        ' migradeTweetIndex receives the newer index first and the older one second, and its
        ' result replaces Outdir's index.
        My.Computer.FileSystem.WriteAllText(Outdir & "\data\js\tweet_index.js", TwArcImgDown_wl.AnalyzeTweetArchive.migradeTweetIndex(My.Computer.FileSystem.ReadAllText(Newdir & "\data\js\tweet_index.js"), My.Computer.FileSystem.ReadAllText(Outdir & "\data\js\tweet_index.js")), False)
    End Sub

    ''' <summary>
    ''' The two paths arrive packed in the MigradeArgs built by StartMigrade.
    ''' </summary>
    Private Sub BackgroundWorker5_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker5.DoWork
        Dim data As MigradeArgs = CType(e.Argument, MigradeArgs)
        Migrade(data.OutDir, data.newDir)
    End Sub

    Private Sub BackgroundWorker5_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker5.ProgressChanged
        Dim state As AnalyzeProessData = e.UserState
        If state.ProessState = AnalyzeProess.Initing Then
            ProgressBarEx1.Style = ProgressBarStyle.Marquee
        Else
            ProgressBarEx1.Style = ProgressBarStyle.Continuous
            If state.ProessState = AnalyzeProess.Paused Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Pausing
            ElseIf state.ProessState = AnalyzeProess.Errord Then
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            Else
                ProgressBarEx1.State = Global.ixnono.mb.BarState.Normal
            End If
            Label1.Text = String.Format(My.Resources.Migradeing, state.DoneFile, state.AllFile)
        End If
        ' The merge uses the percentage as it is: 0 to 100 fits the maximum of 100 set by the
        ' merge-only entry and the first 100 units of the 620 full run.
        ProgressBarEx1.Value = e.ProgressPercentage
        UpdateProgress()
    End Sub

    Private Sub BackgroundWorker5_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker5.RunWorkerCompleted
        If e.Error IsNot Nothing Then
            msgboxex(My.Resources.FinnalyError, e.Error.Message, "", System.Windows.Forms.MessageBoxIcon.Hand)
            ProgressBarEx1.State = Global.ixnono.mb.BarState.Danger
            UpdateProgress()
            DoneProess()
            Return
        End If
        ' In a full run, the merge has used its 100 units and analysis starts directly on
        ' BackgroundWorker1. StartAnalyze's checks are skipped; StartMigrade has already made them
        ' for the first folder.
        If fullmode Then
            AddProgress += 100
            BackgroundWorker1.RunWorkerAsync(textBoxEx1.Text)
        Else
            Label1.Text = My.Resources.Done
            DoneProess()
        End If
    End Sub
End Class
