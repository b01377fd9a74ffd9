Public Structure MigradeArgs
    Public OutDir As String
    Public newDir As String

    ''' <summary>
    ''' The second argument, named old, is stored in newDir.
    ''' </summary>
    Public Sub New(out As String, old As String)
        Me.OutDir = out
        Me.newDir = old
    End Sub
End Structure
