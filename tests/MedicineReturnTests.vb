Imports Xunit

Public Class MedicineReturnTests
    <Fact>
    Public Sub RemainingBillEndsWithItsTotalAndAmountInWords()
        Dim remaining As String = PrintRemainingBill("H1", "R1")
        ' 15 Paracetamol at 25.00 a strip of 10 and 3 Amoxicillin at 12.35.
        Assert.Contains("Total :            74.55", remaining)
        ' 37.50 + 37.05 = 74.55; the words and the double-width amount both give 75.
        Assert.Contains("In words : Seventy Five Rupees only", remaining)
        Assert.Contains("User : ANU              Counter :Main                " + Chr(27) + "E" + Chr(27) + "W1              75.00", remaining)
    End Sub

    <Fact>
    Public Sub RemainingBillTakesOffTheReturnsFractionalDiscount()
        Dim remaining As String = PrintRemainingBill("H1", "R3")
        ' 8 Amoxicillin at 12.35 come to 98.80, less 2.5%.
        Assert.Contains("1  Amoxicillin 250mg   A01       2028-01-31    80    12.35           96.33", remaining)
        Assert.Contains("Total :            96.33", remaining)
    End Sub

    <Fact>
    Public Sub ComplimentaryReturnIsZeroAndNegativeGstPrintsAsZero()
        Dim bill As String = PrintMedicineReturn("H2", "R2")
        Assert.Contains("MEDICINE RETURN BILL (Complimentary)" + Chr(27), bill)
        ' In H2's GST layout the return's CGST and SGST amounts print as 0, though the rates stay
        ' at 6.00.
        Assert.Contains("1  Amoxicillin 250mg       1    0     12.35          0        12.35    6.00         0      6.00         0", bill)
        ' For a complimentary return the words read Zero and the double-width amount shows 0.00.
        Assert.Contains("In words : Zero", bill)
        Assert.Contains(Chr(27) + "W1               0.00" + Chr(27), bill)
    End Sub
End Class
