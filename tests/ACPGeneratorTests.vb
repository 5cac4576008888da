''' <summary>
''' Drives the ACPGenerator form through its buttons and public helpers. Each fact builds its input
''' in a new temporary folder, clicks a button inside Answer, and checks two things: the message of
''' the modal dialog the click opens, which Answer closes and returns, and the files written under
''' the release folder's Output folder. A form is made for each test instance and disposed after it.
''' </summary>
Public Class ACPGeneratorTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit makes a new instance of the class for each fact, so no fact sees text that another
    ''' fact put into the form.
    ''' </summary>
    Private ReadOnly form As New ACPGenerator()

    Public Sub New()
        ' PerformClick raises Click only when the button can be selected, and that needs the form
        ' to be shown.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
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
        ' The working folder is set to an empty folder, so the check below sees anything the click
        ' writes relative to it.
        Directory.SetCurrentDirectory(working)
        Assert.Equal("Determine WelviFen Release Path", Answer(Sub() form.Button1.PerformClick()))
        Assert.Empty(Directory.GetFileSystemEntries(working))
    End Sub

    ' A release folder as the program expects it: the CSV, the type definition and the header in
    ' definition_files, the two files the CSV names in Content. The definition's prefix is rp unless
    ' given.
    Private Function NewRelease(Optional ByVal prefix As String = "rp") As String
        Dim release = NewFolder()
        Dim definitions = Directory.CreateDirectory(Path.Combine(release, "definition_files")).FullName
        Dim content = Directory.CreateDirectory(Path.Combine(release, "Content")).FullName
        ' The title of report.pdf is quoted because it holds a comma, and the manifest must give
        ' it back whole. The issued value of notes.txt, draft, is not a date and must come through
        ' as it stands.
        File.WriteAllText(Path.Combine(definitions, "release.csv"), "File,cm:title," & prefix & ":issued" & vbCrLf & "report.pdf,""Report, final"",2008-09-23 14:10" & vbCrLf & "notes.txt,Notes,draft" & vbCrLf)
        File.WriteAllText(Path.Combine(definitions, "report.xml"), "<model><type name=""" & prefix & ":report""/><namespace uri=""http://example.com/" & prefix & """ prefix=""" & prefix & """/></model>")
        File.WriteAllText(Path.Combine(definitions, "headerxml.xml"), "<header/>")
        File.WriteAllText(Path.Combine(content, "report.pdf"), "pdf")
        File.WriteAllText(Path.Combine(content, "notes.txt"), "txt")
        Return release
    End Function

    <Fact>
    Public Sub GenerateWritesTheContentTheManifestAndTheArchive()
        Dim release = NewRelease(), output = Path.Combine(release, "Output")
        form.txtPath1.Text = release
        Assert.Equal("Generate ACPGenerator done Successfully", Answer(Sub() form.Button1.PerformClick()))
        ' The names are sorted because Directory.GetFiles promises no order.
        Assert.Equal({"notes.txt", "report.pdf"}, Directory.GetFiles(Path.Combine(output, "welviFenXML")).Select(AddressOf Path.GetFileName).OrderBy(Function(name) name))
        Dim manifest As New Xml.XmlDocument()
        manifest.Load(Path.Combine(output, "welviFenXML.xml"))
        Dim names As New Xml.XmlNamespaceManager(manifest.NameTable)
        names.AddNamespace("rp", "http://example.com/rp")
        names.AddNamespace("cm", "http://www.alfresco.org/model/content/1.0")
        Dim nodes = manifest.SelectNodes("/*/rp:report", names)
        Assert.Equal(2, nodes.Count)
        ' The report nodes follow the CSV rows, so node 0 is report.pdf and node 1 is notes.txt.
        Assert.Equal("cm:report.pdf", nodes(0).Attributes("view:childName").Value)
        Assert.Equal("report.pdf", nodes(0).SelectSingleNode(".//cm:name", names).InnerText)
        Assert.Equal("contentUrl=welviFenXML/report.pdf|mimetype=application/pdf|size=15|encoding=UTF-8", nodes(0).SelectSingleNode(".//cm:content", names).InnerText)
        Assert.Equal("Report, final", nodes(0).SelectSingleNode(".//cm:title[last()]", names).InnerText)
        ' The CSV gives 2008-09-23 14:10. The manifest keeps only the date, with a zeroed time,
        ' milliseconds and a +01:00 offset.
        Assert.Equal("2008-09-23T00:00:00.000+01:00", nodes(0).SelectSingleNode(".//rp:issued", names).InnerText)
        Assert.Equal("draft", nodes(1).SelectSingleNode(".//rp:issued", names).InnerText)
        Using zip = Ionic.Zip.ZipFile.Read(Path.Combine(output, "Output.acp"))
            ' The archive holds the manifest at its root and the content folder as an entry of its
            ' own, followed by one entry for each file.
            Assert.Equal({"welviFenXML.xml", "welviFenXML/", "welviFenXML/notes.txt", "welviFenXML/report.pdf"}, zip.EntryFileNames.OrderBy(Function(name) name))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateWithTheDmPrefixDeclaresDmOnceWithTheDefinitionsUri()
        Dim release = NewRelease("dm")
        form.txtPath1.Text = release
        Assert.Equal("Generate ACPGenerator done Successfully", Answer(Sub() form.Button1.PerformClick()))
        Dim manifest As New Xml.XmlDocument()
        manifest.Load(Path.Combine(release, "Output", "welviFenXML.xml"))
        ' With the prefix dm, the manifest's last child takes its namespace URI from the
        ' definition file.
        Assert.Equal("http://example.com/dm", manifest.DocumentElement.LastChild.NamespaceURI)
    End Sub

    <Fact>
    Public Sub GenerateWithoutItsCsvShowsThePathErrorAndKeepsTheEarlierOutput()
        Dim release = NewRelease()
        ' An earlier archive is placed in Output, so the fact can show that a failed run leaves it
        ' as it was.
        Dim earlier = Directory.CreateDirectory(Path.Combine(release, "Output")).FullName
        File.WriteAllText(Path.Combine(earlier, "Output.acp"), "earlier")
        File.Delete(Path.Combine(release, "definition_files", "release.csv"))
        form.txtPath1.Text = release
        Assert.Equal("Error : Path ", Answer(Sub() form.Button1.PerformClick()))
        Assert.Equal("earlier", File.ReadAllText(Path.Combine(earlier, "Output.acp")))
    End Sub

    <Fact>
    Public Sub GetXmlReadsTheTypeAndTheNamespaceAndNothingElse()
        Dim definition = Path.Combine(NewFolder(), "model.xml")
        File.WriteAllText(definition, "<model><type name=""rp:report"" parent=""cm:content""/><namespace uri=""http://example.com/rp"" prefix=""rp""/></model>")
        Assert.Equal("rp:report", form.getXml("type", definition))
        Assert.Equal("http://example.com/rp|rp", form.getXml("namespace", definition))
        ' getXml answers only for the element names type and namespace. For namespace it joins uri
        ' and prefix with a bar, and any other name gives Nothing.
        Assert.Null(form.getXml("model", definition))
    End Sub

    <Fact>
    Public Sub CopyFolderLeavesAnExistingDestinationAlone()
        Dim source = NewFolder(), destination = NewFolder()
        File.WriteAllText(Path.Combine(source, "report.pdf"), "pdf")
        ' Because the destination already exists, CopyFolder copies nothing into it.
        form.CopyFolder(source, destination)
        Assert.Empty(Directory.GetFiles(destination))
    End Sub
End Class
