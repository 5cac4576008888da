' Stand-in for Ionic.Utils.Zip, the early namespace of DotNetZip that no registry serves. It holds
' only the members the program calls and hands them on to DotNetZip's Ionic.Zip.ZipFile.
Namespace Ionic.Utils.Zip
    Public Class ZipFile
        Private ReadOnly zip As Global.Ionic.Zip.ZipFile

        Public Sub New(ByVal fileName As String)
            zip = New Global.Ionic.Zip.ZipFile(fileName)
        End Sub

        ' A file, or the contents of a folder, goes to the root of the archive.
        Public Sub AddItem(ByVal path As String)
            zip.AddItem(path, "")
        End Sub

        Public Sub Save()
            zip.Save()
        End Sub
    End Class
End Namespace
