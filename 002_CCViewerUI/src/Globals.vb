''' <summary>
''' Global values of the user interface.
''' </summary>
''' <remarks>The temporary folder of the program.</remarks>
Module Globals
    ''' <summary>
    ''' GetTempPath ends with a backslash, giving a path like %TEMP%\CCViewer3\.
    ''' </summary>
    Public TempFolder As String = System.IO.Path.GetTempPath & "CCViewer3\"
End Module
