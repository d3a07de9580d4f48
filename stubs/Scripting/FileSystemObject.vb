' Stand-in for the Scripting Runtime's FileSystemObject, which is a COM class that this machine
' does not have. CreateObject("Scripting.FilesystemObject") finds this class by its full name
' when Scripting.dll lies beside the program. It holds only the member the program calls.
Public Class FileSystemObject
    Public Function FileExists(ByVal FileSpec As String) As Boolean
        Return System.IO.File.Exists(FileSpec)
    End Function
End Class
