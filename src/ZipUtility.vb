' CreateZip puts the item named by ZipFileName into an archive at a fixed path through the zip
' library and returns True, or rethrows any failure. DoesFileExist wraps File.Exists.
Imports System
Imports System.IO

Public Class ZipUtility

    Public Shared Function CreateZip(ByVal FileNames() As String, ByVal ZipFileName As String) As Boolean

        Try

            Dim zip As New Ionic.Utils.Zip.ZipFile("C:\test.acp")
            zip.AddItem(ZipFileName)
            zip.Save()
            Return True

        Catch ex As Exception
            Throw ex
        End Try

    End Function


    Private Shared Function DoesFileExist(ByVal FileName As String) As Boolean
        Return File.Exists(FileName)
    End Function
End Class
