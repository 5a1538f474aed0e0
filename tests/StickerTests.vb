Imports Xunit

Public Class StickerTests
    <Fact>
    Public Sub RegionalStickersFallBackToEnglishWhereTheRowHasNoRegionalText()
        Dim stickers() As String = Request("ReqType=PrescriptionSticker&HCode=H1&BillNo=B1&BillType=OP&RegionalLan=Y").Split(New String() {vbCrLf}, StringSplitOptions.None)
        ' Where the row has regional text, it replaces the frequency and the remark.
        Assert.Contains(vbTab + "PARACETAMOL 500MG" + vbTab + "सुबह-शाम" + vbTab + "5" + vbTab + "खाने के बाद" + vbTab, stickers(0))
        ' This row has none, so the English 1-1-1 and Before food stay.
        Assert.Contains(vbTab + "AMOXICILLIN 250MG" + vbTab + "1-1-1" + vbTab + "7" + vbTab + "Before food" + vbTab, stickers(1))
        ' An empty BillNo gives an empty response.
        Assert.Equal("", Request("ReqType=PrescriptionSticker&HCode=H1&BillNo=&BillType=OP&RegionalLan=Y"))
    End Sub
End Class
