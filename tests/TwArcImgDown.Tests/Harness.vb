Imports System.IO
Imports System.Net
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives MainForm on the test's thread, as its user would: shows it, clicks, pumps its message
''' loop, and makes small tweet archives.
''' </summary>
Friend Module Harness
    ''' <summary>
    ''' Answers the message boxes shown from the form last shown, so that none waits for a user.
    ''' </summary>
    Public Boxes As MessageBoxes

    Function ShowMainForm(ParamArray answers As DialogResult()) As TwArcImgDown.MainForm
        Boxes?.Dispose()
        Boxes = New MessageBoxes(answers)
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim form As New TwArcImgDown.MainForm
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Function Find(Of T As Class)(form As Form, name As String) As T
        Dim found As Control() = form.Controls.Find(name, True)
        If found.Length > 0 Then Return TryCast(found(0), T)
        Return TryCast(Find(Of Button)(form, "buttonex1").ContextMenuStrip.Items(name), T)
    End Function

    Sub ClickMenu(form As Form, name As String)
        Find(Of ToolStripMenuItem)(form, name).PerformClick()
    End Sub

    ''' <summary>
    ''' One of the program's own strings.
    ''' </summary>
    Function Res(name As String) As String
        Return New Resources.ResourceManager("TwArcImgDown.Resources", GetType(TwArcImgDown.MainForm).Assembly).GetString(name)
    End Function

    Function LabelText(form As Form) As String
        Return Find(Of Label)(form, "Label1").Text
    End Function

    ''' <summary>
    ''' Pumps the message loop until done is true; fails after a minute.
    ''' </summary>
    Sub WaitFor(done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddMinutes(1)
        While Not done()
            If Date.Now > limit Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
    End Sub

    ''' <summary>
    ''' Runs a job from the menu and waits for its end.
    ''' </summary>
    Sub Run(form As Form, menu As String, endText As String)
        ClickMenu(form, menu)
        WaitForEnd(form, endText)
    End Sub

    ''' <summary>
    ''' Waits until the label shows the text expected at a job's end and the controls are back; a
    ''' message box beyond the number expected fails it.
    ''' </summary>
    Sub WaitForEnd(form As Form, endText As String, Optional boxesExpected As Integer = 0)
        WaitFor(Function()
                    If Boxes.Texts.Count > boxesExpected Then Throw New InvalidOperationException(Boxes.Texts.Last())
                    Return LabelText(form) = endText AndAlso Find(Of Button)(form, "buttonex1").Enabled
                End Function)
    End Sub

    Function NewDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "twarc-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Function Post(id As String, ParamArray urls As String()) As String
        Dim media = String.Join(",", urls.Select(Function(u) "{""media_url_https"":""" & u & """,""media_url"":""http:\/\/pbs.twimg.com\/media\/" & u.Substring(u.LastIndexOf("/"c) + 1) & """}"))
        Return "{""id_str"":""" & id & """,""text"":""ツイート " & id & """,""entities"":{""user_mentions"":[],""media"":[" & media & "],""hashtags"":[],""urls"":[]}}"
    End Function

    ''' <summary>
    ''' Writes an unpacked tweet archive: one data/js/tweets file for each month given with its
    ''' posts, tweet_index.js listing them, index.html, payload_details.js and user_details.js.
    ''' </summary>
    Function MakeArchive(dir As String, months As Dictionary(Of String, String())) As String
        Directory.CreateDirectory(Path.Combine(dir, "data", "js", "tweets"))
        Dim index As New List(Of String)
        For Each posts In months
            File.WriteAllText(Path.Combine(dir, "data", "js", "tweets", posts.Key & ".js"), "Grailbird.data.tweets_" & posts.Key & " = " & vbLf & "[" & String.Join("," & vbLf, posts.Value) & "]")
            index.Add("{""file_name"":""data\/js\/tweets\/" & posts.Key & ".js"",""var_name"":""tweets_" & posts.Key & """,""tweet_count"":" & posts.Value.Length & "}")
        Next
        File.WriteAllText(Path.Combine(dir, "data", "js", "tweet_index.js"), "var tweet_index = [" & String.Join("," & vbLf, index) & "]")
        File.WriteAllText(Path.Combine(dir, "data", "js", "payload_details.js"), "var payload_details = {""tweets"":" & months.Sum(Function(m) m.Value.Length) & "}")
        File.WriteAllText(Path.Combine(dir, "data", "js", "user_details.js"), "var user_details = {""screen_name"":""" & Path.GetFileName(dir) & """}")
        File.WriteAllText(Path.Combine(dir, "index.html"), "<script src=""data/js/tweet_index.js""></script>")
        Return dir
    End Function

    Function ReadFile(ParamArray parts As String()) As String
        Return File.ReadAllText(Path.Combine(parts))
    End Function
End Module

''' <summary>
''' Answers every message box that opens while it lives, in order, keeping the texts shown.
''' </summary>
Friend Class MessageBoxes
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Private ReadOnly answers As Queue(Of DialogResult)
    Private ReadOnly timer As New Timer With {.Interval = 20}

    Public Sub New(ParamArray answers As DialogResult())
        Me.answers = New Queue(Of DialogResult)(answers)
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
            If open.GetType().Name <> "MessageBoxForm" OrElse Not open.Visible Then Continue For
            Texts.Add(CStr(open.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(open)))
            open.DialogResult = If(answers.Count > 0, answers.Dequeue(), DialogResult.OK)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class

''' <summary>
''' An HTTP server on 127.0.0.1 for the images that the test's posts name. A path it holds is
''' served; /slow/ paths send part of a body and then wait until the server is disposed; any other
''' path is 404. Each request's path is counted. DropUrl is a second port that closes each
''' connection unanswered, counting them.
''' </summary>
Friend Class ImageServer
    Implements IDisposable

    Public ReadOnly Files As New Dictionary(Of String, Byte())
    Public ReadOnly Requests As New Concurrent.ConcurrentDictionary(Of String, Integer)
    Public ReadOnly BaseUrl As String
    Public ReadOnly DropUrl As String
    Public Dropped As Integer
    Private ReadOnly listener As New HttpListener
    Private ReadOnly dropper As New Sockets.TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly released As New Threading.ManualResetEvent(False)

    Public Sub New()
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        BaseUrl = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        listener.Prefixes.Add(BaseUrl)
        listener.Start()
        Dim thread As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        thread.Start()
        dropper.Start()
        DropUrl = "http://127.0.0.1:" & CType(dropper.LocalEndpoint, IPEndPoint).Port & "/"
        Dim dropThread As New Threading.Thread(AddressOf Drop) With {.IsBackground = True}
        dropThread.Start()
    End Sub

    Private Sub Drop()
        Try
            While True
                dropper.AcceptTcpClient().Close()
                Threading.Interlocked.Increment(Dropped)
            End While
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Serve()
        While listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Threading.ThreadPool.QueueUserWorkItem(Sub() Answer(context))
        End While
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim path As String = context.Request.RawUrl
        Requests.AddOrUpdate(path, 1, Function(k, n) n + 1)
        Try
            If Files.ContainsKey(path) Then
                context.Response.OutputStream.Write(Files(path), 0, Files(path).Length)
            ElseIf path.StartsWith("/slow/") Then
                context.Response.ContentLength64 = 1000000
                context.Response.OutputStream.Write(New Byte(999) {}, 0, 1000)
                context.Response.OutputStream.Flush()
                released.WaitOne()
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        released.Set()
        listener.Close()
        dropper.Stop()
    End Sub
End Class
