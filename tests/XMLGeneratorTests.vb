''' <summary>
''' Checks two shared members of XMLGenerator. Main, run in a new working folder, must write
''' welviFenXML.xml with a root that matches headerxml.xml node for node. ReadXml must return the
''' outer XML of the third node it reads: after the root model and skipped, that is the type
''' element. Rewriting the file afterwards shows that the file is free again after a read, whether
''' it succeeded or threw.
''' </summary>
Public Class XMLGeneratorTests
    <Fact>
    Public Sub MainCopiesTheHeaderNodeForNode()
        Directory.SetCurrentDirectory(NewFolder())
        File.WriteAllText("headerxml.xml", "<view:view xmlns:view=""http://www.alfresco.org/view/repository/1.0""><view:metadata><view:exportBy>admin</view:exportBy></view:metadata></view:view>")
        XMLGenerator.Main()
        Dim header As New Xml.XmlDocument(), written As New Xml.XmlDocument()
        header.Load("headerxml.xml")
        written.Load("welviFenXML.xml")
        Assert.Equal(header.DocumentElement.OuterXml, written.DocumentElement.OuterXml)
    End Sub

    <Fact>
    Public Sub ReadXmlReturnsTheThirdNode()
        Dim document = Path.Combine(NewFolder(), "model.xml")
        File.WriteAllText(document, "<model><skipped/><type name=""rp:report""/><last/></model>")
        Assert.Equal("<type name=""rp:report"" />", XMLGenerator.ReadXml(document))
        File.WriteAllText(document, "report") ' the file is free again once read
        Assert.Throws(Of Xml.XmlException)(Function() XMLGenerator.ReadXml(document))
        File.WriteAllText(document, "<model/>") ' and once a read has thrown
    End Sub
End Class
