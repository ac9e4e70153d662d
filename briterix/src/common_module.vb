''' <summary>
''' Values shared by the briterix classes and their callers.
''' </summary>
Public Module common_module

    ''' <summary>
    ''' The empty string.
    ''' </summary>
    Public Const EM As String = ""

    ''' <summary>
    ''' Directory separator of the running system: "\" on Windows, "/" on Unix.
    ''' </summary>
    Public ReadOnly DS As String = System.IO.Path.DirectorySeparatorChar.ToString()

End Module
