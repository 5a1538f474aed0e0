Imports Xunit

' One test a job, on tests/data.sql.
Public Class JobTests
    <Fact>
    Public Sub PrintBillPrintsItsLinesAndRoundedAmountAndMarksTheReprint()
        Dim bill As String = PrintBill("H1", "B1")
        Assert.Contains("PHARMACY BILL" + Chr(27), bill)
        ' Paracetamol is priced at 25.00 a strip of 10, so 20 units come to 50, printed without
        ' decimals.
        Assert.Contains("1  Paracetamol 500mg   P01       2027-08-31   20    0    25.00            50", bill)
        Assert.Contains("2  Amoxicillin 250mg   A01       2028-01-31    3    0    12.35         37.55", bill)
        Assert.Contains("Total :            87.55", bill)
        ' Counter C1 rounds to the nearest 0.50.
        Assert.Contains("User : ANU              Counter :Main                " + Chr(27) + "E" + Chr(27) + "W1              87.50", bill)
        ' 50 + 37.55 = 87.55, which lies 0.05 from 87.50 and 0.45 from 88.00, hence 87.50 above;
        ' the words name the unrounded total to the rupee, 88.
        Assert.Contains("In words : Eighty Eight Rupees only", bill)
        ' The second print of B1 in this test carries the duplicate mark.
        Assert.Contains("PHARMACY BILL (Duplicate)" + Chr(27), PrintBill("H1", "B1"))
        ' An unknown bill gives an empty response rather than an error.
        Assert.Equal("", PrintBill("H1", "NONE"))
    End Sub

    <Fact>
    Public Sub PrintMedicineReturnPrintsTheReturnedLinesAndTheirTotal()
        Dim bill As String = PrintMedicineReturn("H1", "R1")
        Assert.Contains("MEDICINE RETURN BILL" + Chr(27), bill)
        Assert.Contains("Bill No. :MR/001", bill)
        ' 5 units at 25.00 a strip of 10 come to 12.50, which the words below name as Twelve.
        Assert.Contains("1  Paracetamol 500mg   P01       2027-08-31    5    0  25.00           12.50", bill)
        Assert.Contains("Total :            12.50", bill)
        Assert.Contains("In words : Twelve Rupees only", bill)
        ' Without NewBill=Y the remaining bill is not appended.
        Assert.DoesNotContain("PHARMACY BILL", bill)
    End Sub

    <Fact>
    Public Sub PrintMedicineReturnWithNewBillPrintsWhatRemainsOfTheBill()
        Dim remaining As String = PrintRemainingBill("H1", "R1")
        Assert.Contains("Bill No. :PB/001", remaining)
        ' 150 is BAL_QTY 15.0 with its point dropped, that is 15 units, and 15 × 25.00 / 10 =
        ' 37.50; likewise 30 means 3 units, and 3 × 12.35 = 37.05.
        Assert.Contains("1  Paracetamol 500mg   P01       2027-08-31   150    25.00           37.50", remaining)
        Assert.Contains("2  Amoxicillin 250mg   A01       2028-01-31    30    12.35           37.05", remaining)
    End Sub

    <Fact>
    Public Sub PrescriptionStickerPrintsATabSeparatedLineAMedicine()
        ' BillNo comes unquoted and still splits to the single bill B1; each medicine is one
        ' tab-separated line ending in CRLF.
        Dim stickers As String = Request("ReqType=PrescriptionSticker&HCode=H1&BillNo=B1&BillType=OP&RegionalLan=N")
        Assert.Equal(String.Join(vbTab, "City Hospital", "01/12/2026", "PT100", "PARACETAMOL 500MG", "1-0-1", "5", "After food", "1", "500", "mg", "Oral",
                                 "In case of allergy to report immediately", "Ravi Kumar", "2027-08-31", "P01") + vbCrLf +
                     String.Join(vbTab, "City Hospital", "01/12/2026", "PT100", "AMOXICILLIN 250MG", "1-1-1", "7", "Before food", "1", "250", "mg", "Oral",
                                 "In case of allergy to report immediately", "Ravi Kumar", "2028-01-31", "A01") + vbCrLf, stickers)
        ' B1 is not of type IP, so nothing is printed.
        Assert.Equal("", Request("ReqType=PrescriptionSticker&HCode=H1&BillNo=B1&BillType=IP&RegionalLan=N"))
    End Sub
End Class
