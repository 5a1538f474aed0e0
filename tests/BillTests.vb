Imports Xunit

' The rules of the pharmacy bill, on tests/data.sql.
Public Class BillTests
    <Fact>
    Public Sub LayoutFollowsTheHospitalsGstSetting()
        ' Prints the same bill B2 for H2 and then for H1; only the hospital decides between the
        ' GST layout and the plain one.
        Dim gst As String = PrintBill("H2", "B2")
        Assert.Contains("GSTIN   :32ABCDE1234F1Z5", gst)
        Assert.Contains("Taxable Amt    CGST%     CGST      SGST%     SGST", gst)
        ' 4 × 12.35 = 49.40 taxable; 6% of that is 2.964, printed as 2.96 for CGST and again for
        ' SGST, so 49.40 + 5.92 = 55.32.
        Assert.Contains("1  Amoxicillin 250mg       4    0     12.35          0        49.40    6.00      2.96      6.00      2.96", gst)
        Assert.Contains("Total Amount(Tax.amt+GST) :         55.32         GST(CGST+SGST) :         5.92", gst)
        Dim plain As String = PrintBill("H1", "B2")
        Assert.DoesNotContain("GSTIN", plain)
        Assert.Contains("Sl#Description         Batch    Exp. date   Qty L.Qty     Rate       Net Amt", plain)
        Assert.Contains("Total :            49.40", plain)
    End Sub

    <Fact>
    Public Sub ComplimentaryBillIsFreeAndItsReprintIsMarkedByUser()
        Dim bill As String = PrintBill("H1", "B3")
        ' Chr(27) is ESC; the title must reach it unmarked, so B3 must not have been printed
        ' before this test.
        Assert.Contains("PHARMACY BILL(Complimentary)" + Chr(27), bill)
        ' ESC W1 switches on double width for the amount, which is padded to 19 characters; a
        ' complimentary bill shows 0.00.
        Assert.Contains(Chr(27) + "W1               0.00" + Chr(27), bill)
        ' Later prints of the same bill are marked: as SUPERVISOR with " *", as the default ANU
        ' with "(Duplicate)".
        Assert.Contains("PHARMACY BILL(Complimentary) *" + Chr(27), PrintBill("H1", "B3", "SUPERVISOR"))
        Assert.Contains("PHARMACY BILL(Complimentary) (Duplicate)" + Chr(27), PrintBill("H1", "B3"))
    End Sub

    ' B4 comes to 86.45: C1 rounds it to the nearest 0.50, C2 up and C3 down to the rupee.
    <Theory>
    <InlineData("C1", "86.50")>
    <InlineData("C2", "87.00")>
    <InlineData("C3", "86.00")>
    Public Sub AmountIsRoundedByTheCountersRule(ByVal counter As String, ByVal amount As String)
        Dim bill As String = PrintBill("H1", "B4", counter:=counter)
        Assert.Contains("Total :            86.45", bill)
        ' Only the double-width amount differs by counter; "86.50".PadLeft(19) puts 14 spaces
        ' before it.
        Assert.Contains(Chr(27) + "W1" + amount.PadLeft(19) + Chr(27), bill)
    End Sub

    <Fact>
    Public Sub LinesBeyondAPageGoOnUnderARepeatedHeader()
        Dim bill As String = PrintBill("H1", "B5")
        Dim pageTwo As String = bill.Substring(bill.IndexOf("To be Continued ...Page 2"))
        Assert.Contains("3  Amoxicillin 250mg", bill.Substring(0, bill.IndexOf("To be Continued ...Page 2")))
        Assert.Contains("Patient Name :sunil roy", pageTwo)
        Assert.True(pageTwo.IndexOf("Sl#Description") < pageTwo.IndexOf("4  Paracetamol 500mg"))
        Assert.Contains("Total :            62.05", pageTwo)
    End Sub

    <Fact>
    Public Sub LineWithNoSalesTaxIsPrinted()
        Dim bill As String = PrintBill("H1", "B6")
        ' 2 × 12.35 = 24.7; the line amount prints without a trailing zero, while the total has
        ' two decimals.
        Assert.Contains("1  Amoxicillin 250mg   A01       2028-01-31    2    0    12.35          24.7", bill)
        Assert.Contains("Total :            24.70", bill)
    End Sub

    <Fact>
    Public Sub FailureIsWrittenToTheLogFileThatWebConfigNames()
        ' A fresh Guid makes the query, and so the expected log line, unique to this run.
        Dim query As String = "ReqType=BL_PrintBill&HCode=H1&Bill_SLNO=B4&CounterCode=C1&phCounterCode=C1&Try=" + Guid.NewGuid().ToString("N")
        Request(query)
        Dim site As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src")
        ' Reads the LogFile setting from the site's Web.config, two folders above the test output;
        ' "~/" is stripped so the path joins to the site folder.
        Dim logFile As String = XDocument.Load(IO.Path.Combine(site, "Web.config")).Descendants("add").First(Function(setting) setting.@key = "LogFile").@value
        Dim log As String = IO.File.ReadAllText(IO.Path.Combine(site, logFile.Replace("~/", "")))
        Assert.Contains("Method : GetRound , Exception: Object reference not set to an instance of an object Exception Path : /DosPrint.aspx?" + query, log)
    End Sub
End Class
