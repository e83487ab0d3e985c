' Checks that Encode removes carriage returns, line feeds, angle brackets, ampersands,
' apostrophes, carets and pipes, and that it leaves no outer spaces. Decode must restore the text
' exactly, and must turn "" into "".
Imports WELNONOFRW.FRW.TTDeveloper

Public Class EncoderTests

    <Fact>
    Public Sub EncodeKeepsLineBreaksAndMarkupOutOfTheTextAndDecodeGivesItBack()
        Dim objEncoder As New Encoder
        Dim StrText As String = "  Recommended:" & vbCrLf & "<b>close</b> & settle 'now'" & vbLf & "100% ^ | "
        Dim StrEncoded As String = objEncoder.Encode(StrText)

        Assert.Equal(StrText, objEncoder.Decode(StrEncoded))
        Assert.Equal(Trim(StrEncoded), StrEncoded)
        For Each chrKept As Char In vbCr & vbLf & "<>&'^|"
            Assert.DoesNotContain(CStr(chrKept), StrEncoded)
        Next
        Assert.Equal("", objEncoder.Decode(""))
    End Sub
End Class
