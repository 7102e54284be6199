' Stand-in for the CRM's file server: copies files under the folder named by the FileServerFolder
' setting (a relative setting lies under My Documents), turning the "\" of stored paths into folders.
Imports System.Configuration

Namespace RSFunctions2

    Public Class DBFiles
        Public Sub SaveToFileServer(ByVal localFile As String, ByVal relativePath As String)
            Dim root As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
                                              ConfigurationManager.AppSettings("FileServerFolder"))
            Dim target As String = Path.Combine(root, relativePath.Replace("\"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(localFile, target, True)
        End Sub
    End Class

End Namespace
