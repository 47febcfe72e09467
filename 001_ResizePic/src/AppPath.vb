''' <summary>
''' Where the program keeps its INI files.
''' </summary>
Public Module AppPath
    ''' <summary>
    ''' The folder of ResizePic.exe, with its trailing separator.
    ''' </summary>
    Public Function GetAppPath() As String
        Return IO.Path.GetDirectoryName(GetType(AppPath).Assembly.Location) & IO.Path.DirectorySeparatorChar
    End Function
End Module
