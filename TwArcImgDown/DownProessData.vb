''' <summary>
''' Plain value types for progress reporting: one state enum shared by analysis and download
''' progress, which add file counts, byte counts and download inputs.
''' </summary>
Public Enum AnalyzeProess
    Initing = 0
    Prosessing = 1
    Paused = 2
    Errord = 3
End Enum

Public Structure AnalyzeProessData
    Public ProessState As AnalyzeProess
    Public AllFile As Integer
    Public DoneFile As Integer
End Structure

Public Structure DownloadProessData
    Public ProessState As AnalyzeProess
    Public AllFile As Integer
    Public DoneFile As Integer
    ''' <summary>
    ''' Byte totals use Long so sizes beyond the Integer range still fit.
    ''' </summary>
    Public fileSize As Long
    Public doneSize As Long
End Structure

Public Structure DownloadParamater
    Public Urls() As String
    Public Dir As String

End Structure
