' Main copies the content of headerxml.xml into welviFenXML.xml, writing with indentation and each
' attribute on its own line. ReadXml returns one node's outer XML from a given file; both resolve
' relative paths against the working directory.
Imports System.IO
Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.Odbc

Public Class XMLGenerator
    ''' <summary>
    ''' Relative paths resolve against the working directory. The content of headerxml.xml is copied
    ''' node for node into welviFenXML.xml.
    ''' </summary>
    Public Shared Sub Main()
        Try
            Dim setting As New XmlWriterSettings
            Using reader As XmlTextReader = New XmlTextReader("headerxml.xml")
                reader.XmlResolver = Nothing
                Dim readerModel As XmlTextReader = New XmlTextReader("waredModel.xml")
                setting.Indent = True
                setting.NewLineOnAttributes = True
                Using writer As XmlWriter = XmlWriter.Create("welviFenXML.xml", setting)

                    writer.WriteNode(reader, True)
                End Using
            End Using


        Catch e As Exception
            Throw e
        End Try
    End Sub

    ''' <summary>
    ''' After the root start tag is consumed, one more Read moves on, and the node it reaches is
    ''' returned. Whether that node is the first child depends on whether whitespace comes before
    ''' it.
    ''' </summary>
    Public Shared Function ReadXml(ByVal path As String) As String

        Try
            Using reader = New XmlTextReader(path)
                reader.XmlResolver = Nothing
                reader.ReadStartElement()
                reader.Read()
                Return reader.ReadOuterXml()
            End Using
        Catch e As Exception
            Throw e
        End Try
    End Function


End Class
