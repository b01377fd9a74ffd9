' Reads a tweet archive JSON document into one stored JsonObject and answers queries over its
' "tweets" array: it collects media image URLs, serializes the object back to text, and lists
' tweets from another archive whose id_str is not present here. LoadJSONData must run before any
' instance query, because each query reads the stored object. A shared helper merges two tweet
' index texts by splicing entries from the second into the first, matched by file_name.
Imports Windows.Data.Json

Public Class AnalyzeTweetArchive
    Private JSONData As JsonObject

    ''' <summary>
    ''' Rejects versions below 6.2; for example, 6.1 passes the first test and then fails the
    ''' second.
    ''' </summary>
    Private Sub CheckPlatform()
        If Environment.OSVersion.Version.Major < 6 Then Throw New PlatformNotSupportedException
        If Environment.OSVersion.Version.Major = 6 And Environment.OSVersion.Version.Minor < 2 Then Throw New PlatformNotSupportedException
    End Sub

    Public Sub New()
        CheckPlatform()
    End Sub

    Public Sub LoadJSONData(JSONText As String)
        JSONData = JsonObject.Parse(JSONText)
    End Sub

    Public Function GetImageUrls() As String()
        Dim tweets = JSONData.GetNamedArray("tweets")
        Dim Urls_list_buf As New Generic.LinkedList(Of String)
        If tweets.Count > 0 Then
            For i As UInteger = 0 To tweets.Count - 1
                Dim obj = tweets.GetObjectAt(i)
                ' Exit For ends the whole scan at the first "Delete_Checker" entry, so tweets
                ' after it are never read.
                If obj.GetNamedString("id_str") = "Delete_Checker" Then Exit For
                ' Each tweet is expected to carry entities.media, since the named getters throw
                ' when a key is missing.
                If obj.GetNamedObject("entities").GetNamedArray("media").Count >= 1 Then
                    For Each media_urls As IJsonValue In obj.GetNamedObject("entities").GetNamedArray("media")
                        Urls_list_buf.AddLast(media_urls.GetObject.GetNamedString("media_url_https"))
                    Next
                End If
            Next
        End If
        ' With no URLs the upper bound is -1, which gives an empty array rather than Nothing.
        Dim Urls_list(Urls_list_buf.Count - 1) As String

        ' Walks the linked list node by node, so the array keeps the tweets' original order.
        Dim buf = Urls_list_buf.First
        If Urls_list_buf.Count > 0 Then
            For i As Integer = 0 To Urls_list_buf.Count - 1
                Urls_list(i) = buf.Value
                buf = buf.Next
            Next
        End If
        Return Urls_list
    End Function

    Public Function ToJSONString() As String
        Return JSONData.Stringify
    End Function

    Public Function returnNotFondJSONData(check As String) As String
        Dim tweets = JSONData.GetNamedArray("tweets")
        Dim Str_id_buf As New Generic.List(Of String)

        If tweets.Count > 0 Then
            For i As UInteger = 0 To tweets.Count - 1
                Dim obj = tweets.GetObjectAt(i)
                Str_id_buf.Add(obj.GetNamedString("id_str"))
            Next
        End If

        Dim data1 = JsonObject.Parse(check)
        Dim CallObj As JsonObject = Nothing
        Dim strBuf2 As String = ""
        Dim data2 = data1.GetNamedArray("tweets")

        If data2.Count > 0 Then
            For Each val As IJsonValue In data2
                CallObj = val.GetObject
                If CallObj.GetNamedString("id_str") = "Delete_Checker" Then Continue For
                If Str_id_buf.Contains(CallObj.GetNamedString("id_str")) Then Continue For
                ' Each kept tweet is followed by CRLF and a comma, so two tweets give
                ' "{a}\r\n,{b}\r\n,".
                strBuf2 &= CallObj.Stringify() & vbCrLf & ","
            Next
        End If
        ' Only the last comma is removed, and the final CRLF stays, which leaves a fragment for
        ' pasting into an array.
        If strBuf2.Length > 0 Then
            strBuf2 = strBuf2.Remove(strBuf2.Length - 1)
        End If
        Return strBuf2
    End Function

    Public Shared Function migradeTweetIndex(data1 As String, data2 As String) As String
        ' Cuts any text before the first "[" so the array can be parsed inside an object; input
        ' without "[" makes Remove throw.
        Dim jsondata1 = JsonObject.Parse("{""tweetIndex"":" & data1.Remove(0, data1.IndexOf("["c)) & "}")
        Dim jsondata2 = JsonObject.Parse("{""tweetIndex"":" & data2.Remove(0, data2.IndexOf("["c)) & "}")

        Dim file_name_buf As New List(Of String)
        Dim tweetIndex_1 = jsondata1.GetNamedArray("tweetIndex")
        If tweetIndex_1.Count > 0 Then
            For i As UInteger = 0 To tweetIndex_1.Count - 1
                Dim obj = tweetIndex_1.GetObjectAt(i)
                file_name_buf.Add(obj.GetNamedString("file_name"))
            Next
        End If

        Dim obj_buffer As JsonObject = Nothing
        Dim stringbuf As String = ""
        Dim tweetIndex_2 = jsondata2.GetNamedArray("tweetIndex")
        If tweetIndex_2.Count > 0 Then
            For Each val As IJsonValue In tweetIndex_2
                obj_buffer = val.GetObject
                If file_name_buf.Contains(obj_buffer.GetNamedString("file_name")) Then
                    Continue For
                End If
                ' New entries are added with tweet_count reset to 0.
                obj_buffer.SetNamedValue("tweet_count", JsonValue.CreateNumberValue(0))

                stringbuf &= "," & vbLf & obj_buffer.Stringify
            Next
        End If
        If stringbuf.Length > 0 Then
            stringbuf &= vbLf
            ' With no existing element to follow, the first entry's comma is dropped.
            If tweetIndex_1.Count = 0 Then stringbuf = stringbuf.Remove(0, 1)
        End If

        ' Splices into the raw data1 text before its last "]", so its prefix is kept: "x=[{a}]"
        ' plus {b} becomes "x=[{a},\n{b}\n]".
        stringbuf = data1.Insert(data1.LastIndexOf("]"c), stringbuf)
        Return stringbuf
    End Function


End Class
