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
    End Sub
End Class
