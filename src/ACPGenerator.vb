' Builds an import package from a release folder picked in a folder dialog. The generate button
' finds the CSV and the definition XML in definition_files and reads the CSV into a DataSet
' through the ODBC text driver. It then rebuilds Output, copies the Content files into it, and
' writes welviFenXML.xml with one typed node per CSV row, taking the node type and namespace from
' the definition XML through getXml. Finally it zips Output into Output.acp. The loop counters i
' and j are class fields that both generation loops share.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc

''' <summary>
''' Form that turns a release folder into an import package. The folder must hold a definition_files
''' subfolder, with the CSV and the type definition XML, and a Content subfolder. The result is an
''' Output folder holding the copied content, the manifest welviFenXML.xml and the archive
''' Output.acp.
''' </summary>
Public Class ACPGenerator
#Region "Definitions"
    Public aFields() As String
    ''' <summary>
    ''' Holds the node type from the definition XML, split on the colon into prefix and name, so
    ''' "dm:report" gives "dm" and "report"; it is refilled for every CSV row.
    ''' </summary>
    Public aTypeFields() As String
#End Region
    ''' <summary>
    ''' These are shared loop counters for Button1_Click, with i over files and rows and j over
    ''' columns, kept at class level rather than per method.
    ''' </summary>
    Private i, j As Integer
#Region "Form Methods"
    'browse path
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' The path box changes only when the dialog is confirmed; a cancel leaves the earlier path
        ' in place.
        If FolderBrowserDialog.ShowDialog = DialogResult.OK Then
            txtPath1.Text = FolderBrowserDialog.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Scans the elements in document order and stops at the first one whose name equals parameter.
    ''' For "type" it returns the first attribute, and for "namespace" it returns the first two
    ''' attributes joined by "|". Any other parameter reads the whole file without a match.
    ''' </summary>
    Public Function getXml(ByVal parameter As String, ByVal strXmlFileUrl As String) As String
        Dim xmlReader As XmlTextReader = Nothing
        Dim result As String

        Try
            xmlReader = New XmlTextReader(strXmlFileUrl)
            xmlReader.WhitespaceHandling = WhitespaceHandling.None
            ' With no resolver, external references in the definition file are not fetched while
            ' it is read.
            xmlReader.XmlResolver = Nothing

            Do While xmlReader.Read()
                Select Case xmlReader.NodeType
                    Case XmlNodeType.Element

                        ' Attributes are taken by position, not by name, so their order in the
                        ' file decides the result; for example <namespace uri="a.b" prefix="x"/>
                        ' yields "a.b|x".
                        If xmlReader.Name = parameter And parameter = "type" Then
                            result = xmlReader.GetAttribute(0)
                            Exit Do
                        ElseIf xmlReader.Name = parameter And parameter = "namespace" Then
                            result = xmlReader.GetAttribute(0) + "|" + xmlReader.GetAttribute(1)
                            Exit Do
                        End If
                End Select
            Loop

            xmlReader.Close()

        Catch e As Exception
            ' The reader is closed before the exception is rethrown so the definition file is not
            ' left open.
            If xmlReader IsNot Nothing Then xmlReader.Close()
            Throw e
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Builds the whole package in one pass: checks the path, finds the input files, reads the CSV,
    ''' recreates Output, copies the content, then writes the manifest and zips it. Any exception
    ''' ends up in the outer handler as a message box.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim ns() As String = New String(1) {}
        Dim w As XmlTextWriter = Nothing

        Try
            If txtPath1.Text = String.Empty Then
                MessageBox.Show("Determine WelviFen Release Path", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If
            Dim repositoryUrl = txtPath1.Text
            Dim xmlDefFiles = Directory.GetFiles(repositoryUrl + "\definition_files")
            Dim objCSV As String
            Dim objXML As String

            For i = 0 To xmlDefFiles.Length - 1
                ' The extension is the second dot-separated piece of the name, so "data.csv" gives
                ' "csv". The csv test ignores case, but the xml test needs lowercase and skips
                ' headerxml.xml. If several files match, the last one listed wins.
                If Path.GetFileName(xmlDefFiles(i)).Split("."c)(1).ToLower = "csv" Then
                    objCSV = Path.GetFileName(xmlDefFiles(i))
                ElseIf Path.GetFileName(xmlDefFiles(i)).Split("."c)(1) = "xml" And Path.GetFileName(xmlDefFiles(i)) <> "headerxml.xml" Then
                    objXML = xmlDefFiles(i)
                End If
            Next
            ' The text driver treats each file in the definition_files folder as a table, so the
            ' CSV is queried by its file name.
            Dim cnnEmp As New OdbcConnection("Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq=" & txtPath1.Text & "\definition_files;" & _
               "Extensions=asc,csv,tab,txt;Persist Security Info=False")

            Dim cmd As New OdbcCommand
            Dim da As New OdbcDataAdapter
            Dim ds As New DataSet()
            cmd.Connection = cnnEmp
            cmd.CommandType = CommandType.Text
            ' Any "]" in the file name is doubled so that the name stays one bracketed table
            ' identifier.
            cmd.CommandText = "select * from [" & Replace(objCSV, "]", "]]") & "]"

            If cnnEmp.State = ConnectionState.Closed Then
                cnnEmp.Open()
            End If

            da.SelectCommand = cmd
            ' If the fill fails, the run stops here before Output is touched. The Finally block
            ' closes the connection whether or not the fill succeeds.
            Try
                da.Fill(ds)
            Catch ex As Exception
                MessageBox.Show("Error : Path ", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Finally
                cnnEmp.Close()
            End Try

            ' The old Output folder, with any earlier manifest and archive, is deleted recursively
            ' so each run starts empty.
            If Directory.Exists(repositoryUrl & "\Output") Then
                Directory.Delete(repositoryUrl & "\Output", True)
            End If

            Dim WelviFenPath As DirectoryInfo = Directory.CreateDirectory(repositoryUrl & "\Output")


            ' Because Output was just recreated, the target never exists yet, so CopyFolder always
            ' copies. Only the top-level files of Content are copied.
            Me.CopyFolder(repositoryUrl & "\Content", repositoryUrl & "\Output\welviFenXML")


            Dim settings As XmlWriterSettings = New XmlWriterSettings
            settings.Indent = True
            settings.NewLineOnAttributes = True
            If Directory.Exists(repositoryUrl & "\Output" & "\welviFenXML.xml") = False Then
                w = New XmlTextWriter(repositoryUrl & "\Output" & "\welviFenXML.xml", New UTF8Encoding())
                w.Formatting = Formatting.Indented
                w.Indentation = 4


                w.WriteStartDocument()
                ' The root view element opens first and holds a metadata block of fixed exporter
                ' values; every row node below is written inside this root.
                w.WriteStartElement("view", "view", "http://www.alfresco.org/view/repository/1.0")
                w.WriteStartElement("view", "metadata", "http://www.alfresco.org/view/repository/1.0")
                w.WriteStartElement("view", "exportBy", "http://www.alfresco.org/view/repository/1.0")
                w.WriteValue("admin")
                w.WriteEndElement()
                w.WriteStartElement("view", "exportDate", "http://www.alfresco.org/view/repository/1.0")
                w.WriteValue("2007-04-24T17:30:48.535+01:00")
                w.WriteEndElement()
                w.WriteStartElement("view", "exporterVersion", "http://www.alfresco.org/view/repository/1.0")
                w.WriteValue("1.4.0 (build-105)")
                w.WriteEndElement()
                w.WriteStartElement("view", "exportOf", "http://www.alfresco.org/view/repository/1.0")
                w.WriteValue("/app:company_home/cm:Published")
                w.WriteEndElement()
                w.WriteEndElement()
                ' Each CSV row becomes one node. Column 0 holds the content file name, which is
                ' used for the child name, the name, the title, the description and the content
                ' URL.
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    Dim type = getXml("type", objXML)
                    aTypeFields = type.Split(New Char() {":"c})
                    ' The element is named prefix:name from the type attribute, and the namespace
                    ' attributes written after it declare the prefixes it uses.
                    w.WriteStartElement(aTypeFields(0) + ":" + aTypeFields(1))
                    w.WriteAttributeString("xmlns", "")
                    w.WriteAttributeString("xmlns:nt", "http://www.jcp.org/jcr/nt/1.0")
                    w.WriteAttributeString("xmlns:app", "http://www.alfresco.org/model/application/1.0")
                    w.WriteAttributeString("xmlns:d", "http://www.alfresco.org/model/dictionary/1.0")
                    w.WriteAttributeString("xmlns:sys", "http://www.alfresco.org/model/system/1.0")
                    w.WriteAttributeString("xmlns:alf", "http://www.alfresco.org")
                    w.WriteAttributeString("xmlns:ver", "http://www.alfresco.org/model/versionstore/1.0")
                    w.WriteAttributeString("xmlns:mix", "http://www.jcp.org/jcr/mix/1.0")
                    w.WriteAttributeString("xmlns:bpm", "http://www.alfresco.org/model/bpm/1.0")
                    w.WriteAttributeString("xmlns:jcr", "http://www.jcp.org/jcr/1.0")
                    w.WriteAttributeString("xmlns:fm", "http://www.alfresco.org/model/forum/1.0")
                    w.WriteAttributeString("xmlns:cm", "http://www.alfresco.org/model/content/1.0")
                    w.WriteAttributeString("xmlns:rule", "http://www.alfresco.org/model/rule/1.0")
                    ' A definition whose prefix is dm declares dm itself, below.
                    If getXml("namespace", objXML).Split(New Char() {"|"c})(1) <> "dm" Then
                        w.WriteAttributeString("xmlns:dm", "dm.new.model")
                    End If
                    w.WriteAttributeString("xmlns:sv", "http://www.jcp.org/jcr/sv/1.0")
                    w.WriteAttributeString("xmlns:usr", "http://www.alfresco.org/model/user/1.0")
                    w.WriteAttributeString("xmlns:view", "http://www.alfresco.org/view/repository/1.0")
                    w.WriteAttributeString("xmlns:act", "http://www.alfresco.org/model/action/1.0")
                    w.WriteAttributeString("xmlns:wf", "http://www.alfresco.org/model/workflow/1.0")
                    ' Declares the definition's own prefix with its URI; "a.b|x" from getXml gives
                    ' xmlns:x="a.b".
                    w.WriteAttributeString("xmlns:" & getXml("namespace", objXML).Split(New Char() {"|"c})(1), getXml("namespace", objXML).Split(New Char() {"|"c})(0))
                    w.WriteAttributeString("xmlns:custom", "custom.model")
                    w.WriteAttributeString("view:childName", "cm:" & ds.Tables(0).Rows(i)(0))

                    w.WriteStartElement("view:aspects")
                    w.WriteStartElement("cm:auditable")
                    w.WriteEndElement()
                    w.WriteStartElement("sys:referenceable")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:titled")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:author")
                    w.WriteEndElement()
                    w.WriteStartElement("app:inlineeditable")
                    w.WriteEndElement()
                    w.WriteEndElement() ' aspect end

                    w.WriteStartElement("view:properties")
                    w.WriteStartElement("cm:name")
                    w.WriteValue(ds.Tables(0).Rows(i)(0))
                    w.WriteEndElement()
                    w.WriteStartElement("sys:node-dbid")
                    w.WriteEndElement()
                    w.WriteStartElement("sys:store-identifier")
                    w.WriteValue("SpacesStore")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:content")
                    ' The MIME subtype is the text after the first dot of the file name, so
                    ' "report.pdf" gives
                    ' contentUrl=welviFenXML/report.pdf|mimetype=application/pdf; size and
                    ' encoding are written as fixed values.
                    w.WriteValue("contentUrl=welviFenXML/" & ds.Tables(0).Rows(i)(0) & "|mimetype=application/" & ds.Tables(0).Rows(i)(0).Split(".")(1) & "|size=15|encoding=UTF-8")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:title")
                    w.WriteValue(ds.Tables(0).Rows(i)(0))
                    w.WriteEndElement()
                    w.WriteStartElement("sys:node-uuid")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:author")
                    w.WriteValue("WelviFen Capture Tool")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:modifier")
                    w.WriteValue("WelviFen Capture Tool")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:modified")
                    w.WriteValue("2008-09-23T13:50:49.000+01:00")
                    w.WriteEndElement()

                    w.WriteStartElement("app:editInline")
                    w.WriteValue("true")
                    w.WriteEndElement()
                    w.WriteStartElement("sys:store-protocol")
                    w.WriteValue("workspace")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:creator")

                    w.WriteValue("WelviFen Capture Tool")
                    w.WriteEndElement()
                    w.WriteStartElement("cm:description")
                    w.WriteValue(ds.Tables(0).Rows(i)(0))
                    w.WriteEndElement()
                    w.WriteStartElement("cm:categories")
                    w.WriteStartElement("view:values")
                    w.WriteEndElement()
                    w.WriteEndElement() ' categories end

                    w.WriteStartElement("cm:created")
                    w.WriteValue("2008-09-23T13:50:49.000+01:00")
                    w.WriteEndElement()

                    ' Columns after the first become property elements named by their header
                    ' caption, so a header "dm:author" gives <dm:author> holding that row's cell.
                    For j = 0 To ds.Tables(0).Columns.Count - 1
                        If j <> 0 Then
                            w.WriteStartElement(ds.Tables(0).Columns(j).Caption)


                            ' Any value that IsDate accepts is rewritten as a date-only timestamp.
                            ' For example, a cell read as 15 March 2008 becomes
                            ' "2008-03-15T00:00:00.000+01:00", and other values are written as
                            ' they are.
                            If IsDate(ds.Tables(0).Rows(i)(j)) Then
                                w.WriteValue(CType(ds.Tables(0).Rows(i)(j), Date).ToString("yyyy-MM-dd") & "T00:00:00.000+01:00")
                            Else
                                w.WriteValue(ds.Tables(0).Rows(i)(j))
                            End If

                            w.WriteEndElement()
                        End If

                    Next
                    w.WriteEndElement() ' properties end
                    w.WriteStartElement("view:associations")
                    w.WriteEndElement()
                    w.WriteEndElement() ' type end

                Next
                w.WriteEndDocument()
                w.Close()
                ' The archive is created inside Output and the Output folder itself is added to
                ' it, so it takes the copied content and the manifest just closed.
                Dim zip As New Ionic.Utils.Zip.ZipFile(repositoryUrl & "\Output" & "\Output.acp")
                zip.AddItem(repositoryUrl & "\Output")
                zip.Save()
                MessageBox.Show("Generate ACPGenerator done Successfully", "ACPGenerator", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If




        Catch ex As Exception
            ' Closing the writer on failure releases the manifest file, but the partly written
            ' Output folder stays on disk.
            If w IsNot Nothing Then w.Close()
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Copies only the files directly inside sourceFolder into a new destFolder. If destFolder
    ''' already exists, nothing is copied at all.
    ''' </summary>
    Public Sub CopyFolder(ByVal sourceFolder As String, ByVal destFolder As String)

        Dim files() As String
        Try
            If Directory.Exists(destFolder) = False Then
                Directory.CreateDirectory(destFolder)
                files = Directory.GetFiles(sourceFolder)
                For Each filePath As String In files
                    Dim name As String = Path.GetFileName(filePath)
                    Dim dest As String = Path.Combine(destFolder, name)
                    File.Copy(filePath, dest)
                Next
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
End Class
