' Converts a screen's entity variables, detail dataset and error XML into one XML string, and back
' again. FuncSetXMLString writes the ENTITY, DATASET and ERRMSG parts, in that order, inside
' XMLMSG. FuncGetXMLString parses that string back and refills its ByRef arguments. Each ENTVAR
' keeps the VB type name of its value in TYPE, so a Nothing value is written as "Nothing" and
' returns as Nothing rather than "". The reader needs the detail schema that the writer leaves
' out, so that it can rebuild tables, columns and DBNull fields.
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace WELNONOFRW.FRW.TTXMLMessage
    ''' <summary>The message between a screen and its business layer:
    ''' &lt;XMLMSG&gt;&lt;ENTITY&gt;&lt;ENTVAR NAME="evUsrId" TYPE="String"&gt;value&lt;/ENTVAR&gt;...&lt;/ENTITY&gt;
    ''' &lt;DATASET&gt;(the DETAIL dataset)&lt;/DATASET&gt;&lt;ERRMSG&gt;...&lt;/ERRMSG&gt;&lt;/XMLMSG&gt;</summary>
    Public Class clsXMLMessage

        ''' <summary>Entity collection (items by key NAME and INNERTEXT), dataset and ERRMSG XML to one message.</summary>
        Public Function FuncSetXMLString(ByVal ColnEntVar() As Collection, ByVal dsFlds As DataSet, ByVal StrErrMsg As String) As String
            Try
                Dim sbXml As New StringBuilder
                Dim objSettings As New XmlWriterSettings
                objSettings.OmitXmlDeclaration = True
                ' Entitize writes carriage returns as character references, so a value's "\r\n"
                ' survives parsing instead of being normalized to "\n".
                objSettings.NewLineHandling = NewLineHandling.Entitize
                objSettings.ConformanceLevel = ConformanceLevel.Fragment
                ' The writer buffers its output; ToString is called only after End Using has
                ' flushed it, and calling it earlier could return a truncated message.
                Using objWriter As XmlWriter = XmlWriter.Create(sbXml, objSettings)
                    objWriter.WriteStartElement("XMLMSG")
                    objWriter.WriteStartElement("ENTITY")
                    If Not ColnEntVar Is Nothing Then
                        For Each colEnt As Collection In ColnEntVar
                            ' A Nothing entry is skipped, so the parsed array can be shorter than
                            ' the array written.
                            If colEnt Is Nothing Then Continue For
                            Dim objValue As Object = colEnt.Item("INNERTEXT")
                            objWriter.WriteStartElement("ENTVAR")
                            objWriter.WriteAttributeString("NAME", colEnt.Item("NAME"))
                            ' TypeName gives "String" for text and "Nothing" for a missing value;
                            ' the reader acts on "Nothing" only.
                            objWriter.WriteAttributeString("TYPE", TypeName(objValue))
                            If Not objValue Is Nothing Then objWriter.WriteString(CStr(objValue))
                            objWriter.WriteEndElement()
                        Next
                    End If
                    objWriter.WriteEndElement()
                    objWriter.WriteStartElement("DATASET")
                    ' Only data is written, as the dataset's root element (for example DETAIL),
                    ' and DBNull columns are left out; the reader must be given the schema to
                    ' restore them.
                    If Not dsFlds Is Nothing Then dsFlds.WriteXml(objWriter, XmlWriteMode.IgnoreSchema)
                    objWriter.WriteEndElement()
                    ' StrErrMsg goes in unescaped, so it must already be one well-formed ERRMSG
                    ' element; "" or Nothing (equal to "" in VB) gives an empty ERRMSG.
                    objWriter.WriteRaw(If(StrErrMsg = "", "<ERRMSG></ERRMSG>", StrErrMsg))
                    objWriter.WriteEndElement()
                End Using
                Return sbXml.ToString()
            Catch
                Throw
            End Try
        End Function

        ''' <summary>A message back to its parts: each entity collection gets the items NAME, TYPE and
        ''' INNERTEXT in that order (the value is item 3), the dataset is rebuilt from the schema
        ''' (or from the data where no schema is given), ERRMSG comes back as its XML.</summary>
        Public Function FuncGetXMLString(ByVal StrXml As String, ByRef ColnEntVar() As Collection, ByRef dsFlds As DataSet, ByRef StrErrMsg As String, ByVal StrDetXmlSchema As String) As Boolean
            Try
                Dim xmlDoc As New XmlDocument
                ' Keeps values that are all spaces, or padded with spaces, exactly as they were
                ' written.
                xmlDoc.PreserveWhitespace = True
                xmlDoc.LoadXml(StrXml)

                Dim objNodes As XmlNodeList = xmlDoc.SelectNodes("XMLMSG/ENTITY/ENTVAR")
                Dim intCtr As Integer
                ' With no ENTVAR nodes this is ReDim (-1), which gives an empty array rather than
                ' Nothing.
                ReDim ColnEntVar(objNodes.Count - 1)
                For intCtr = 0 To objNodes.Count - 1
                    Dim objNode As XmlElement = objNodes(intCtr)
                    ColnEntVar(intCtr) = New Collection
                    ' Items are added in the order NAME, TYPE, INNERTEXT, so the value is also
                    ' reachable as Item(3) of the 1-based Collection.
                    ColnEntVar(intCtr).Add(objNode.GetAttribute("NAME"), "NAME")
                    ColnEntVar(intCtr).Add(objNode.GetAttribute("TYPE"), "TYPE")
                    ' Only "Nothing" changes how the value is read; every other TYPE comes back as
                    ' the string inner text, so an Integer 5 returns as "5".
                    If objNode.GetAttribute("TYPE") = "Nothing" Then
                        ColnEntVar(intCtr).Add(Nothing, "INNERTEXT")
                    Else
                        ColnEntVar(intCtr).Add(objNode.InnerText, "INNERTEXT")
                    End If
                Next

                dsFlds = New DataSet
                ' The schema is loaded first, so that ReadXml with IgnoreSchema fills the existing
                ' typed tables; without a schema, Auto infers tables from the data.
                If Not StrDetXmlSchema = "" Then dsFlds.ReadXmlSchema(New StringReader(StrDetXmlSchema))
                ' Selects the first child of DATASET, which is the dataset's own root element.
                Dim objDsNode As XmlNode = xmlDoc.SelectSingleNode("XMLMSG/DATASET/*")
                If Not objDsNode Is Nothing Then
                    dsFlds.ReadXml(New XmlNodeReader(objDsNode), If(StrDetXmlSchema = "", XmlReadMode.Auto, XmlReadMode.IgnoreSchema))
                End If

                Dim objErrNode As XmlNode = xmlDoc.SelectSingleNode("XMLMSG/ERRMSG")
                ' OuterXml returns the whole ERRMSG element, so the reply's error XML comes back
                ' exactly as it was written.
                StrErrMsg = If(objErrNode Is Nothing, "<ERRMSG></ERRMSG>", objErrNode.OuterXml)
                ' Every failure is rethrown, so the caller only ever sees True or an exception.
                Return True
            Catch
                Throw
            End Try
        End Function
    End Class
End Namespace
