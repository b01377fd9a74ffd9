''' <summary>
''' Value type pairing an output directory string with a new directory string, assigned together
''' through the constructor.
''' </summary>
Public Structure MigradeArgs
    Public OutDir As String
    Public newDir As String

    Public Sub New(out As String, newDir As String)
        Me.OutDir = out
        Me.newDir = newDir
    End Sub
End Structure
