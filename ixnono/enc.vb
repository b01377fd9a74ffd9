''' <summary>
''' File hashes for MainForm's URL caches.
''' </summary>
Public Module enc
    ''' <summary>
    ''' The SHA-1 of the file's bytes as lowercase hex, so the same bytes always give the same text.
    ''' </summary>
    Public Function GetSHA1Hashf(path As String) As String
        Using sha As New Security.Cryptography.SHA1Managed, stream As IO.Stream = IO.File.OpenRead(path)
            Return String.Concat(sha.ComputeHash(stream).Select(Function(b) b.ToString("x2")))
        End Using
    End Function
End Module
