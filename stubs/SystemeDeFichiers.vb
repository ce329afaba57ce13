' Stand-in for My.Computer.FileSystem of Visual Basic's run-time library, compiled into the program.
' Under Mono, FileExists and DirectoryExists answer False for a relative path written with Windows
' separators, such as the program's "C:\Users\...\Templates" and its Temp folder, which land under the
' current folder; the library's other members find those paths. Each member that the installer calls
' is handed on to Microsoft.VisualBasic.FileIO.FileSystem, the two that fail after the separators are
' turned into the platform's own.
Namespace My

    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As New SystemeDeFichiers
    End Class

    Friend Class SystemeDeFichiers
        Private Shared Function Chemin(ByVal unChemin As String) As String
            Return unChemin.Replace("\"c, System.IO.Path.DirectorySeparatorChar)
        End Function

        Public Function FileExists(ByVal file As String) As Boolean
            Return Global.Microsoft.VisualBasic.FileIO.FileSystem.FileExists(Chemin(file))
        End Function

        Public Function DirectoryExists(ByVal directory As String) As Boolean
            Return Global.Microsoft.VisualBasic.FileIO.FileSystem.DirectoryExists(Chemin(directory))
        End Function

        Public Sub CreateDirectory(ByVal directory As String)
            Global.Microsoft.VisualBasic.FileIO.FileSystem.CreateDirectory(directory)
        End Sub

        Public Sub DeleteDirectory(ByVal directory As String, ByVal onDirectoryNotEmpty As Global.Microsoft.VisualBasic.FileIO.DeleteDirectoryOption)
            Global.Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(directory, onDirectoryNotEmpty)
        End Sub

        Public Sub CopyDirectory(ByVal sourceDirectoryName As String, ByVal destinationDirectoryName As String, ByVal overwrite As Boolean)
            Global.Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(sourceDirectoryName, destinationDirectoryName, overwrite)
        End Sub

        Public Sub CopyFile(ByVal sourceFileName As String, ByVal destinationFileName As String, Optional ByVal overwrite As Boolean = False)
            Global.Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(sourceFileName, destinationFileName, overwrite)
        End Sub

        Public Sub DeleteFile(ByVal file As String)
            Global.Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(file)
        End Sub

        Public Sub RenameFile(ByVal file As String, ByVal newName As String)
            Global.Microsoft.VisualBasic.FileIO.FileSystem.RenameFile(file, newName)
        End Sub
    End Class
End Namespace
