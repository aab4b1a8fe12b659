' Stands in for Scripting (scrrun.dll): FileSystemObject.CopyFolder, done with System.IO.
Namespace Scripting

    Public Class FileSystemObject
        ' Copies the folder's contents (recursively) into Destination, which is made if missing.
        Public Sub CopyFolder(Source As String, Destination As String, Optional OverWriteFiles As Boolean = True)
            IO.Directory.CreateDirectory(Destination)
            For Each f In IO.Directory.GetFiles(Source)
                IO.File.Copy(f, IO.Path.Combine(Destination, IO.Path.GetFileName(f)), OverWriteFiles)
            Next
            For Each d In IO.Directory.GetDirectories(Source)
                CopyFolder(d, IO.Path.Combine(Destination, IO.Path.GetFileName(d)), OverWriteFiles)
            Next
        End Sub
    End Class
End Namespace
