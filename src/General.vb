''' <summary>
''' Holds program-wide shared values; PermitWork starts True and the others start at their type
''' defaults.
''' </summary>
Module General
    Public GameTime As Integer
    Public Sound As Boolean
    Public MyPath As String
    Public PermitWork As Boolean = True
    Public regInfoStr As String
End Module
