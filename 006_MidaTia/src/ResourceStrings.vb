''' <summary>
''' Log entry types passed to AddLine.
''' </summary>
Module ResourceStrings
    Public Const BASIC As Integer = 1
    Public Const CRITICAL As Integer = 3
    Public Const [ERROR] As Integer = 3
End Module
