Public Class ACPGeneratorTests
    Private ReadOnly form As New ACPGenerator()

    Public Sub New()
        form.Show()
    End Sub

    <Fact>
    Public Sub BrowsePutsThePickedFolderIntoThePath()
        Dim release = NewFolder()
        form.FolderBrowserDialog.SelectedPath = release
        Answer(Sub() form.btnBrowse.PerformClick())
        Assert.Equal(release, form.txtPath1.Text)
    End Sub

    <Fact>
    Public Sub GenerateWithAnEmptyPathAsksForTheReleasePathAndWritesNothing()
        Dim working = NewFolder()
        Directory.SetCurrentDirectory(working)
        Assert.Equal("Determine WelviFen Release Path", Answer(Sub() form.Button1.PerformClick()))
        Assert.Empty(Directory.GetFileSystemEntries(working))
    End Sub

    <Fact>
    Public Sub GetXmlReadsTheTypeAndTheNamespaceAndNothingElse()
        Dim definition = Path.Combine(NewFolder(), "model.xml")
        File.WriteAllText(definition, "<model><type name=""rp:report"" parent=""cm:content""/><namespace uri=""http://example.com/rp"" prefix=""rp""/></model>")
        Assert.Equal("rp:report", form.getXml("type", definition))
        Assert.Equal("http://example.com/rp|rp", form.getXml("namespace", definition))
        Assert.Null(form.getXml("model", definition))
    End Sub

    <Fact>
    Public Sub CopyFolderLeavesAnExistingDestinationAlone()
        Dim source = NewFolder(), destination = NewFolder()
        File.WriteAllText(Path.Combine(source, "report.pdf"), "pdf")
        form.CopyFolder(source, destination)
        Assert.Empty(Directory.GetFiles(destination))
    End Sub
End Class
