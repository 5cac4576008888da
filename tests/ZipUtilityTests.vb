Public Class ZipUtilityTests
    ' Under MONO_IOMAP every managed file call reads "C:\test.acp" as "C:/test.acp"; libc's rename
    ' takes the name as it stands.
    <Runtime.InteropServices.DllImport("libc")>
    Private Shared Function rename(ByVal oldName As String, ByVal newName As String) As Integer
    End Function

    <Fact>
    Public Sub CreateZipPacksTheItemAndAnswersTrue()
        Dim working = NewFolder()
        Directory.SetCurrentDirectory(working)
        File.WriteAllText("report.pdf", "pdf")
        Directory.CreateDirectory("C:") ' the drive of the fixed archive path, as MONO_IOMAP maps it
        Assert.True(ZipUtility.CreateZip(Nothing, Path.Combine(working, "report.pdf")))
        Assert.Equal(0, rename(Assert.Single(Directory.GetFiles(working, "*.acp")), "test.zip"))
        Using zip = Ionic.Zip.ZipFile.Read("test.zip")
            Assert.Equal({"report.pdf"}, zip.EntryFileNames)
        End Using
    End Sub
End Class
