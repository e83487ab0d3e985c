Imports System.IO
Imports WELNONOFRW.FRW.TTDBManager

Namespace WELNONOFRW.FRW.TTDeveloper
    ''' <summary>String and resource helpers of the screens.</summary>
    Public Class StrManip
        Dim objDB As New DBManager

        ''' <summary>The resource of the given kind (e.g. "CAPTION") for the key "MenuId_Control" in
        ''' the language; Nothing when there is none.</summary>
        Public Function FNReadResource(ByVal StrKey As String, ByVal StrLang As String, ByVal StrResType As String) As String
            Try
                Return objDB.FnGetValue("SELECT res_value FROM gen_resource WHERE res_key = @p0 AND lang_id = @p1 AND res_type = @p2", StrKey, StrLang, StrResType)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>The XML as a DataSet, read with the schema when one is given; an empty one
        ''' for no XML.</summary>
        Public Function FnXMLToDS(ByVal StrXml As String, ByVal StrSchema As String) As DataSet
            Try
                Dim dsResult As New DataSet
                If Not StrSchema = "" Then dsResult.ReadXmlSchema(New StringReader(StrSchema))
                If Not StrXml = "" Then dsResult.ReadXml(New StringReader(StrXml), If(StrSchema = "", XmlReadMode.Auto, XmlReadMode.IgnoreSchema))
                Return dsResult
            Catch
                Throw
            End Try
        End Function
    End Class

    ''' <summary>Keeps multi-line text and markup inside the XML dataset: the encoded text has no
    ''' line break, markup or surrounding space; Decode gives the text back.</summary>
    Public Class Encoder
        Public Function Encode(ByVal StrText As String) As String
            If StrText = "" Then Return ""
            Return Uri.EscapeDataString(StrText)
        End Function

        Public Function Decode(ByVal StrText As String) As String
            If StrText = "" Then Return ""
            Return Uri.UnescapeDataString(StrText)
        End Function
    End Class
End Namespace
