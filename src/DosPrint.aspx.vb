Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Pharmacy_DosPrint
    Inherits System.Web.UI.Page

    Private _dt As New DataTable
    ''' <summary>
    ''' Shared by PrintBill and PrintMedicineReturn. Both read the printer-head settings
    ''' opn_billbackward and opn_billforward from its OpPrinterHead table and use only the first
    ''' row.
    ''' </summary>
    Dim RegistrationBLL As New RegistrationBLL
    Private _sb As New Text.StringBuilder()
    ''' <summary>
    ''' Filled in Page_Load before any print method runs. PrintBill and PrintMedicineReturn take
    ''' HospitalDecimal from it as the number of decimals for every FormatNumber call, so they rely
    ''' on Page_Load having set it in the same request.
    ''' </summary>
    Private _HospitalDto As New HospitalDto
    ''' <summary>
    ''' Used for error logging in every Catch block and, in PrintPrescriptionSticker, for formatting
    ''' the prescription date.
    ''' </summary>
    Private _genFun As New GenFunction
    Private _HospitalBll As New HospitalBLL
    ''' <summary>
    ''' Set from the oucode request value in Page_Load. GetRound splits it on commas and writes the
    ''' first part back, so after the first call the field holds only that first code.
    ''' </summary>
    Dim ouCode As String
    ''' <summary>
    ''' Counter code from the request. GetRound passes it to GetPharmacyRoudingDetails to pick the
    ''' rounding rule for this counter.
    ''' </summary>
    Dim phCounterCode As String

    ''' <summary>
    ''' Collects the request values the printers need and stores them where the private methods read
    ''' them: the hospital code in session, the counter and unit codes in fields, and the hospital
    ''' record in _HospitalDto. These must be set before the dispatch below, because PrintBill,
    ''' PrintMedicineReturn and GetRound take no parameters for them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim HCode As String
        HCode = Request("HCode")
        ' Stored in session because PrintBill, PrintMedicineReturn and GetRound later read
        ' Session("HoCode") in the same request when they look up multi-hospital GST settings and
        ' rounding details.
        Session("HoCode") = HCode
        phCounterCode = Request("phCounterCode")
        ouCode = Request("oucode")
        Dim CriteriaHospDecimal As New Criteria
        ' An empty Criteria is passed and only the first hospital returned is kept. If none comes
        ' back, ElementAtOrDefault gives Nothing, and reading HospitalDecimal on the next line
        ' throws outside any Try, so no printout is produced.
        _HospitalDto = _HospitalBll.Retrieve(CriteriaHospDecimal).ElementAtOrDefault(0)
        Dim DecimalPlaces As Decimal = Convert.ToDecimal(_HospitalDto.HospitalDecimal)
        Dim sButton As String = Request("ReqType")
        ' All five bill request types run the same PrintBill. Layout differences come from the
        ' data it reads (GST flag, print count, CACR), not from ReqType. An unrecognised or
        ' missing ReqType writes nothing to the response.
        If sButton = "BL_PrintBill" Then
            PrintBill()

        ElseIf sButton = "BLNormal_PrintBill" Then
            PrintBill()

        ElseIf sButton = "BL_PrintSettledBill" Then
            PrintBill()

        ElseIf sButton = "BLIns_PrintBill" Then
            PrintBill()
        ElseIf sButton = "BLIns_PrintSettledBill" Then
            PrintBill()

        ElseIf sButton = "BL_PrintMedicineReturn" Then
            PrintMedicineReturn()

        ElseIf sButton = "PrescriptionSticker" Then
            ' The sticker request takes its bill number, regional-language flag and bill type from
            ' separate request values. PrintPrescriptionSticker returns at once when the bill
            ' number is empty.
            Dim sBmcSlno As String = Request("BillNo")
            Dim sRegional As String = Request("RegionalLan")
            Dim sBillType As String = Request("BillType")
            PrintPrescriptionSticker(sBmcSlno, sRegional, sBillType)
        End If

    End Sub
    ''' <summary>
    ''' Writes one sale bill as printer text. Rows from PB_BilledDetails become item lines, and the
    ''' header fields come from the first row only. Amounts are recomputed per row from MRP, pack
    ''' and strip sizes and the loose quantity, and totals are accumulated as the rows go. After the
    ''' last row, the footer prints the totals, the amount in words and the rounded payable figure.
    ''' </summary>
    Private Sub PrintBill()
        Dim ObjBLL As New PharmacyBLL
        Dim ObjMedicineBll As New MedicineReturnBLL
        Dim _dt As New DataTable
        Dim _drugLic As New DataTable
        Dim _build As New Text.StringBuilder()
        Dim BmcSlno As String
        Dim counter As Integer
        Dim CounterCode As String
        Dim countername As String
        Dim p As Integer
        Dim _slno As Integer = 0
        Dim j As Integer = 0
        ' Bill_SLNO selects the bill and CounterCode the counter. CounterName and UserName are
        ' printed in the footer, and UserName also decides how a reprint is marked in the title.
        BmcSlno = Request("Bill_SLNO")
        CounterCode = Request("CounterCode")
        countername = Request("CounterName")
        Dim UserName As String = Request("UserName")
        Dim TotalDiscAmt As Decimal = 0.0
        Dim TotalGSTAmt As Decimal = 0.0
        Dim AmountAfterDisc As Decimal = 0.0
        Dim DiscAmt As Double = 0.0
        Dim TotalCessAmt As Decimal = 0.0
        Dim LineAmount As Decimal = 0.0
        Dim ItemBreakRate As Decimal = 0.0
        Dim ItemNetRate As Decimal = 0.0
        Dim TotalRate As Decimal = 0.0
        Dim slProcessCount1 As Integer = 0
        Dim pageno As Integer = 1
        Dim sLineIteration As Integer = 0
        Try
            ' Read before anything is printed. A value above 1 marks this as a reprint, which
            ' changes the title suffix below.
            Dim iPrintCount As Integer = ObjBLL.GetPrintCount(BmcSlno)
            Dim _dtMultiHospital As New DataTable
            Dim strIsGSTEnabled As String = "N"
            _dtMultiHospital = ObjMedicineBll.GetMultiHospitalDetails(Session("HoCode"))
            Dim GSTValue As String = ""
            ' The GST layout is used only when a multi-hospital record exists and MHC_GST is
            ' exactly "Y". With no record, the bill prints in the non-GST layout with no GSTIN.
            If _dtMultiHospital.Rows.Count > 0 Then
                strIsGSTEnabled = _dtMultiHospital.Rows(0).Item("MHC_GST").ToString()
                GSTValue = _dtMultiHospital.Rows(0).Item("MHC_GSTIN").ToString()
            End If
            Dim DecimalPlaces As Decimal = Convert.ToDecimal(_HospitalDto.HospitalDecimal)
            _dt = ObjBLL.PB_BilledDetails(BmcSlno)
            _drugLic = ObjBLL.GetDrugLICNo(CounterCode)
            ' Everything below, including the print-count update, runs only when the bill has at
            ' least one row. A bill number with no rows produces an empty response.
            If _dt.Rows.Count > 0 Then

                Dim vHeadDetails As New DataTable
                vHeadDetails = RegistrationBLL.OpPrinterHead
                ' Both values come from the first printer-head row. A missing row or a non-numeric
                ' value throws, and the Catch logs it, leaving the response empty.
                Dim lineBackward As Integer = Convert.ToInt32(vHeadDetails.Rows(0).Item("opn_billbackward").ToString())
                Dim lineForward As Integer = Convert.ToInt32(vHeadDetails.Rows(0).Item("opn_billforward").ToString())
                Dim Cacr As String = ""
                ' CACR "M" marks a complimentary bill. It adds this suffix to the title and later
                ' forces the payable amount to zero.
                If _dt.Rows(0).Item("BMC_CACR").ToString() = "M" Then
                    Cacr = "(Complimentary)"
                End If
                ' On a reprint, SUPERVISOR and SUPPORTUSER get only an asterisk after the title,
                ' while any other user gets "(Duplicate)". For example, a second complimentary
                ' print by another user reads "PHARMACY BILL(Complimentary) (Duplicate)", and a
                ' non-complimentary one reads "PHARMACY BILL (Duplicate)".
                If iPrintCount > 1 Then
                    If UserName = "SUPERVISOR" Or UserName = "SUPPORTUSER" Then
                        Cacr = Cacr + " " + "*"

                    Else
                        Cacr = Cacr + " " + "(Duplicate)"

                    End If


                End If
                ' Sends opn_billbackward copies of ESC j 1, the ESC/P reverse paper feed, one per
                ' line, before the header.
                For lineno As Integer = 1 To lineBackward
                    _build.AppendLine(Chr(27) + "j" + "1")
                Next
                ' ESC SI switches the printer to condensed characters for the whole bill, which
                ' gives the wide column layout room on the line.
                _build.Append(Chr(27) + Chr(15))
                ' ESC E with ESC W1 prints the title bold and double width. ESC F with ESC W0
                ' turns both off again, so the rest of the line prints normally.
                _build.AppendLine("Tin No : " + IIf(IsDBNull(_dt.Rows(0).Item("PHC_TINNUMBER").ToString()), "", _dt.Rows(0).Item("PHC_TINNUMBER").ToString()) + Space(25) + Chr(27) + "E" + Chr(27) + "W1PHARMACY BILL" + Cacr + Chr(27) + "F" + Chr(27) + "W0" + Space(20))
                ' With GST on, the middle of the first header line carries the GSTIN ("GSTIN   :"
                ' plus 21 padded characters). Without GST, the same 30 characters are left blank,
                ' so Bill No. stays in the same column in both layouts.
                If strIsGSTEnabled = "Y" Then
                    _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(16), _dt.Rows(0).Item("HOC_PTNAME").ToString().PadRight(16)) + "GSTIN   :" + GSTValue.PadRight(21) + "Bill No. ".PadRight(13) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("BM_NO").ToString()), "".PadRight(26), _dt.Rows(0).Item("BM_NO").ToString().PadRight(26)))
                Else
                    _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(16), _dt.Rows(0).Item("HOC_PTNAME").ToString().PadRight(16)) + "".PadRight(30) + "Bill No. ".PadRight(13) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("BM_NO").ToString()), "".PadRight(26), _dt.Rows(0).Item("BM_NO").ToString().PadRight(26)))
                End If
                _build.AppendLine("Patient No. ".PadRight(13) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("PT_NO").ToString()), "".PadRight(16), _dt.Rows(0).Item("PT_NO").ToString().PadRight(16)) + "Doctor".PadRight(8) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("DOC_NAME").ToString()), "".PadRight(21), _dt.Rows(0).Item("DOC_NAME").ToString().PadRight(21)) + "Date ".PadRight(13) + ":" + _dt.Rows(0).Item("billdate").ToString().PadRight(20))
                ' The two layouts have different columns. GST bills show discount, taxable amount
                ' and the CGST/SGST rates and amounts, and move batch and expiry to a second line
                ' per item. Non-GST bills show batch and expiry inline and a single net amount.
                If strIsGSTEnabled = "Y" Then
                    _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                    _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Disc.Amt ".PadLeft(11) + "Taxable Amt ".PadLeft(13) + "CGST% ".PadLeft(9) + "CGST ".PadLeft(9) + "SGST% ".PadLeft(11) + "SGST ".PadLeft(9))
                    _build.AppendLine("-------------------------------------------------------------------------------------------------------------")

                Else

                    _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                    _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Batch".PadRight(9) + "Exp. date".PadRight(10) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Net Amt ".PadLeft(14))
                    _build.AppendLine("-------------------------------------------------------------------------------------------------------------")

                End If
                Dim dr As DataRow
                ' Each row adds 1 to the item number and 2 to the page-line counter _slno. So
                ' _slno reaches 6 on every third item, and a page break happens there, whether the
                ' layout printed one or two lines for the item.
                For Each dr In _dt.Select
                    counter = counter + 1
                    _slno = _slno + 2
                    ' The sold count is turned into money by MRP type. "N" prices per unit, "B"
                    ' divides MRP by pack and strip sizes, and any other value divides by strip
                    ' size only. With MRP 120, pack 10, strip 12 and quantity 5, type "B" gives
                    ' 120/10/12*5 = 5.00, and the default gives 120/12*5 = 50.00.
                    If dr("itc_mrpType") = "N" Then
                        ItemNetRate = FormatNumber(Convert.ToDouble(dr("ITN_MRP")) * Convert.ToDouble(dr("BDN_QTY")), DecimalPlaces)
                    ElseIf dr("itc_mrpType") = "B" Then
                        ItemNetRate = FormatNumber((Convert.ToDouble(dr("ITN_MRP")) / Convert.ToDouble(dr("ITN_PACK")) / Convert.ToDouble(dr("ITN_STRIP")) * Convert.ToDouble(dr("BDN_QTY").ToString())), DecimalPlaces)
                    Else
                        ItemNetRate = FormatNumber((Convert.ToDouble(dr("ITN_MRP")) / Convert.ToDouble(dr("ITN_STRIP")) * Convert.ToDouble(dr("BDN_QTY").ToString())), DecimalPlaces)
                    End If

                    Dim breaksize As Integer = 0
                    ' breaksize is the number of loose pieces a unit is split into. A breakable
                    ' item with no positive break quantity is treated as splitting into one piece,
                    ' so the loose-rate divisions below never divide by zero for it.
                    If dr("PBC_ITC_BREAKABLE") = "Y" And Convert.ToDecimal(dr("PBN_ITN_BREAKQTY")) <= 0 Then

                        breaksize = 1
                    Else

                        breaksize = dr("PBN_ITN_BREAKQTY")
                    End If
                    ' Loose pieces are priced only for breakable items with a non-zero loose
                    ' quantity, using the same MRP-type rules divided by breaksize. For a type
                    ' other than "N" or "B", with MRP 60, strip 10, 4 loose pieces and breaksize
                    ' 2, the loose rate is 60/10*4/2 = 12.00. Otherwise the loose rate is 0.
                    If dr("BDN_LOOSE") <> "0" And dr("PBC_ITC_BREAKABLE") = "Y" Then
                        If dr("itc_mrpType") = "N" Then
                            ItemBreakRate = FormatNumber(Convert.ToDouble(dr("ITN_MRP") / breaksize) * Convert.ToDouble(dr("BDN_LOOSE")), DecimalPlaces)
                        ElseIf dr("itc_mrpType") = "B" Then
                            ItemBreakRate = FormatNumber((Convert.ToDouble(dr("ITN_MRP")) / Convert.ToDouble(dr("ITN_PACK")) / Convert.ToDouble(dr("ITN_STRIP")) / breaksize * Convert.ToDouble(dr("BDN_LOOSE").ToString())), DecimalPlaces)
                        Else
                            ItemBreakRate = FormatNumber((Convert.ToDouble(dr("ITN_MRP")) / Convert.ToDouble(dr("ITN_STRIP")) * Convert.ToDouble(dr("BDN_LOOSE").ToString()) / breaksize), DecimalPlaces)
                        End If
                    Else
                        ItemBreakRate = 0
                    End If
                    TotalRate = FormatNumber(Convert.ToDouble(Decimal.Add(ItemNetRate, ItemBreakRate)) + Convert.ToDouble(dr("BDN_CGSTAMT")) + Convert.ToDouble(dr("BDN_SGSTAMT")) - Convert.ToDouble(dr("detdisamt")), DecimalPlaces)
                    DiscAmt = Convert.ToDouble(dr("detdisamt"))
                    ' Each tax and price field is kept as text formatted to DecimalPlaces. The
                    ' CGST and SGST strings are printed as they are and are also added to numeric
                    ' totals below, where VB converts them back to numbers.
                    Dim vSaleTax As String = FormatNumber(IIf(IsDBNull(dr("BMN_SALETAX")), 0, dr("BMN_SALETAX").ToString()), DecimalPlaces)
                    Dim vitemamount As String = FormatNumber(IIf(IsDBNull(dr("ITN_MRP").ToString()), 0, dr("ITN_MRP").ToString()), DecimalPlaces)
                    Dim vitemcess As String = FormatNumber(IIf(IsDBNull(dr("bmn_cess").ToString()), 0, dr("bmn_cess").ToString()), DecimalPlaces)
                    Dim vCGSTPer As String = FormatNumber(IIf(IsDBNull(dr("BDN_CGSTPER").ToString()), 0, dr("BDN_CGSTPER").ToString()), DecimalPlaces)
                    Dim vCGSTAmt As String = FormatNumber(IIf(IsDBNull(dr("BDN_CGSTAMT").ToString()), 0, dr("BDN_CGSTAMT").ToString()), DecimalPlaces)
                    Dim vSGSTPer As String = FormatNumber(IIf(IsDBNull(dr("BDN_SGSTPER").ToString()), 0, dr("BDN_SGSTPER").ToString()), DecimalPlaces)
                    Dim vSGSTAmt As String = FormatNumber(IIf(IsDBNull(dr("BDN_SGSTAMT").ToString()), 0, dr("BDN_SGSTAMT").ToString()), DecimalPlaces)
                    Dim vTaxOnNet As Object = IIf(IsDBNull(dr("BDC_TAXONNET").ToString()), 0, dr("BDC_TAXONNET").ToString())
                    ' The taxable column depends on whether tax was computed on net. With
                    ' BDC_TAXONNET "Y", the stored BDN_AMOUNT is printed; otherwise the recomputed
                    ' unit-plus-loose value is used. Non-GST bills always print BDN_AMOUNT.
                    If strIsGSTEnabled = "Y" Then
                        If vTaxOnNet = "Y" Then
                            LineAmount = FormatNumber(Convert.ToDouble(dr("BDN_AMOUNT")), DecimalPlaces)
                        Else
                            LineAmount = FormatNumber(Decimal.Add(ItemNetRate, ItemBreakRate), DecimalPlaces)
                        End If
                    Else
                        LineAmount = Convert.ToDouble(dr("BDN_AMOUNT"))
                    End If

                    Dim expirationDate As Object
                    expirationDate = IIf(IsDBNull(dr("ITD_EXPDATE").ToString()), "", dr("ITD_EXPDATE").ToString().Trim())
                    Dim exp As String = ""
                    ' For the GST batch line, the expiry is shortened to MM/YY: the month padded
                    ' to two digits and the last two digits of the year. The non-GST layout prints
                    ' the stored expiry text unchanged. An empty expiry leaves exp empty.
                    If expirationDate <> "" Then
                        Dim mon As String = Month(expirationDate).ToString().PadLeft(2, "0")
                        Dim yr As String = Year(expirationDate).ToString.Substring(2, 2)
                        exp = mon + "/" + yr
                    End If

                    If strIsGSTEnabled = "Y" Then
                        ' Column widths match the GST column header above. The description is cut
                        ' to 20 characters by TrimData, so long names cannot push the numeric
                        ' columns to the right.
                        _build.AppendLine(counter.ToString.PadRight(3) + IIf(IsDBNull(dr("ITC_DESC").ToString()), "".PadRight(20), TrimData(dr("ITC_DESC").ToString(), 20).PadRight(20)) + IIf(IsDBNull(dr("BDN_QTY").ToString()), "".PadRight(5), dr("BDN_QTY").ToString().PadLeft(5)) + IIf(IsDBNull(dr("BDN_LOOSE").ToString()), "".PadRight(5), dr("BDN_LOOSE").ToString().PadLeft(5)) + vitemamount.Trim().PadLeft(10) + DiscAmt.ToString().PadLeft(11) + LineAmount.ToString().PadLeft(13) + vCGSTPer.PadLeft(8) + vCGSTAmt.PadLeft(10) + vSGSTPer.PadLeft(10) + vSGSTAmt.PadLeft(10))
                        _build.AppendLine("".PadRight(3) + "Batch:".PadRight(0) + IIf(IsDBNull(dr("ITC_BATCHNO").ToString()), "".PadLeft(10), dr("ITC_BATCHNO").ToString().Trim().PadRight(5)) + "Expiry:".PadLeft(3) + exp.PadRight(3))
                    Else
                        ' Non-GST line: batch and expiry take 10 characters each between
                        ' description and quantity, matching the non-GST header columns.
                        _build.AppendLine(counter.ToString.PadRight(3) + IIf(IsDBNull(dr("ITC_DESC").ToString()), "".PadRight(20), TrimData(dr("ITC_DESC").ToString(), 20).PadRight(20)) + IIf(IsDBNull(dr("ITC_BATCHNO").ToString()), "".PadRight(10), dr("ITC_BATCHNO").ToString().Trim().PadRight(10)) + IIf(IsDBNull(dr("ITD_EXPDATE").ToString()), "".PadRight(10), dr("ITD_EXPDATE").ToString().Trim().PadRight(10)) + IIf(IsDBNull(dr("BDN_QTY").ToString()), "".PadRight(5), dr("BDN_QTY").ToString().PadLeft(5)) + IIf(IsDBNull(dr("BDN_LOOSE").ToString()), "".PadRight(5), dr("BDN_LOOSE").ToString().PadLeft(5)) + vitemamount.Trim().PadLeft(9) + " " + LineAmount.ToString().PadLeft(13))

                    End If
                    ' GST bills add CGST and SGST to each line amount in the running total;
                    ' non-GST line amounts are added as printed. For example, a line of 100.00
                    ' with CGST 6.00 and SGST 6.00 adds 112.00 in the GST layout.
                    If strIsGSTEnabled = "Y" Then
                        AmountAfterDisc = AmountAfterDisc + LineAmount + vCGSTAmt + vSGSTAmt
                    Else
                        AmountAfterDisc = AmountAfterDisc + LineAmount
                    End If


                    ' TotalGSTAmt becomes the GST(CGST+SGST) figure in the GST footer. Cess and
                    ' discount totals are accumulated alongside it row by row.
                    TotalGSTAmt = Decimal.Add(TotalGSTAmt, Decimal.Add(Convert.ToDecimal(vCGSTAmt), Convert.ToDecimal(vSGSTAmt)))
                    TotalCessAmt = TotalCessAmt + vitemcess
                    TotalDiscAmt = TotalDiscAmt + Convert.ToDouble(dr("detdisamt"))
                    ' A page ends after every third item unless that item is the last one. pageno
                    ' starts at 1 and is raised before printing, so the first such line reads
                    ' "Page 2".
                    If Not _dt.Rows.Count = counter And _slno = 6 Then
                        pageno += 1
                        _build.AppendLine("".PadRight(30) + "    " + "To be Continued ..." + "Page " & pageno & "  ".PadRight(40) + "".PadRight(30))
                        _build.AppendLine("")

                    End If

                    ' On the last row the footer is scheduled through slProcessCount1. If the last
                    ' item opened a new page (_slno 2), j keeps 2 for the footer spacing.
                    ' Otherwise blank lines pad from _slno up to 6 (three lines for 4, one for 6),
                    ' and _slno is forced to 6 so the page-break block below also runs. The For
                    ' loop leaves j at 7.
                    If _dt.Rows.Count = counter And _slno <= 2 Then
                        slProcessCount1 = 1
                        j = _slno
                    ElseIf _dt.Rows.Count = counter And _slno > 2 Then
                        j = _slno
                        For j = _slno To 6
                            _build.AppendLine("")
                        Next
                        _slno = 6
                        slProcessCount1 = 1
                    End If
                    ' Page break: 14 - (6 + 6) + 8 = 10 blank lines, then the Continued marker and
                    ' a repeat of the patient, doctor and column headers, after which _slno
                    ' restarts at 0. Because the last-row case above forces _slno to 6, a bill
                    ' whose last page holds two or three items also gets this repeated header
                    ' before its totals.
                    If _slno = 6 Then
                        sLineIteration = 14 - (6 + _slno)
                        sLineIteration = sLineIteration + 2 + 6
                        Dim slLineIteration As Integer = 1
                        For slLineIteration = 1 To sLineIteration
                            _build.AppendLine("")
                        Next
                        _build.AppendLine("".PadRight(30) + "       Continued ... ".PadRight(40) + "".PadRight(30))
                        _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(16), _dt.Rows(0).Item("HOC_PTNAME").ToString().PadRight(16)) + "".PadRight(30) + "Bill No. ".PadRight(13) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("BM_NO").ToString()), "".PadRight(16), _dt.Rows(0).Item("BM_NO").ToString().PadRight(20)))
                        _build.AppendLine("Patient No. ".PadRight(13) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("PT_NO").ToString()), "".PadRight(16), _dt.Rows(0).Item("PT_NO").ToString().PadRight(16)) + "Doctor".PadRight(8) + ":" + IIf(IsDBNull(_dt.Rows(0).Item("DOC_NAME").ToString()), "".PadRight(21), _dt.Rows(0).Item("DOC_NAME").ToString().PadRight(21)) + "Date ".PadRight(13) + ":" + _dt.Rows(0).Item("billdate").ToString().PadRight(20))
                        If strIsGSTEnabled = "Y" Then
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Disc.Amt ".PadLeft(11) + "Taxable Amt ".PadLeft(13) + "CGST% ".PadLeft(9) + "CGST ".PadLeft(9) + "SGST% ".PadLeft(11) + "SGST ".PadLeft(8))
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")

                        Else
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Batch".PadRight(10) + "Exp. date".PadRight(10) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Net Amt ".PadLeft(15))
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")


                        End If

                        _slno = 0
                    End If

                    ' The footer is printed once, after the last item. It contains the total line,
                    ' the amount in words, the user and counter, and the payable amount in bold
                    ' double width.
                    If slProcessCount1 = 1 Then

                        If strIsGSTEnabled = "Y" Then
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            ' The GST footer shows AmountAfterDisc (line amounts plus GST) beside
                            ' the summed GST. The non-GST footer shows only the total.
                            _build.AppendLine("".PadLeft(20) + "".PadLeft(6) + "Total Amount(Tax.amt+GST) : ".PadLeft(14) + FormatNumber(AmountAfterDisc, DecimalPlaces).PadLeft(13) + "".PadLeft(6) + "GST(CGST+SGST) : ".PadLeft(20) + TotalGSTAmt.ToString().PadLeft(12))
                        Else

                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("".PadLeft(40) + "Total : ".PadLeft(20) + FormatNumber(AmountAfterDisc, DecimalPlaces).PadLeft(16))
                        End If

                        Dim NetAmount As String = FormatNumber(AmountAfterDisc, DecimalPlaces)
                        Dim RAmount As Decimal
                        ' Complimentary bills print a payable amount of 0. Other bills pass the
                        ' formatted total through GetRound, which applies the counter's rounding
                        ' rule; for example, 123.37 with PHN_ROUND 50 and type "N" becomes 123.50.
                        If dr("BMC_CACR") = "M" Then
                            RAmount = 0.0
                        Else
                            RAmount = FormatNumber(GetRound(NetAmount), DecimalPlaces)
                        End If
                        ' Convert.ToInt64 rounds the payable amount to a whole number, with halves
                        ' going to the even neighbour, so the words never include a fraction. For
                        ' example, 123.50 is spelled as 124 and 122.50 as 122.
                        Dim GetInString = GetInWords(Convert.ToInt64(RAmount))
                        _build.AppendLine("In words : " + GetInString)
                        If strIsGSTEnabled = "Y" Then
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            ' The bold right-hand figure is RAmount, not AmountAfterDisc. The
                            ' printed payable amount therefore includes rounding and is zero for
                            ' complimentary bills.
                            _build.AppendLine("User : " + IIf(IsDBNull(UserName), "".PadRight(30), UserName.PadRight(30)) + "Counter :".PadLeft(15) + IIf(IsDBNull(countername), "".PadRight(20), countername.PadRight(20)) + Chr(27) + "E" + Chr(27) + "W1" + FormatNumber(RAmount, DecimalPlaces).PadLeft(19) + Chr(27) + "F" + Chr(27) + "W0")

                        Else
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("User : " + IIf(IsDBNull(UserName), "".PadRight(30), UserName.PadRight(11)) + "Counter :".PadLeft(15) + IIf(IsDBNull(countername), "".PadRight(20), countername.PadRight(20)) + Chr(27) + "E" + Chr(27) + "W1" + FormatNumber(RAmount, DecimalPlaces).PadLeft(19) + Chr(27) + "F" + Chr(27) + "W0")

                        End If

                        ' Blank lines after the footer are 14 - (j + 10) + 2. With j = 2 that is 4
                        ' lines; with j = 7, left by the padding loop, it is -1 and the loop runs
                        ' zero times. VB evaluates the For bound once, so reusing slLineIteration1
                        ' as both counter and bound still runs the original count.
                        Dim slLineIteration1 As Integer = 0
                        slLineIteration1 = 14 - (j + 5 + 5)
                        slLineIteration1 = slLineIteration1 + 2

                        For slLineIteration1 = 1 To slLineIteration1
                            _build.AppendLine("")
                        Next


                    End If
                    ' j is cleared only after the footer has used it, and only when a page break
                    ' has just restarted _slno.
                    If _slno = 0 Then
                        j = 0
                    End If


                Next

                ' Trailing blank lines, as many as opn_billforward from the printer head.
                For p = 1 To lineForward
                    _build.AppendLine("")
                Next
                ' Chr(18), DC2 in ESC/P, cancels the condensed mode that ESC SI selected before
                ' the header.
                _build.AppendLine(Chr(18)) ' For Epson Printer.
                ' The whole bill goes out in one Response.Write. An exception anywhere earlier
                ' skips both this write and the print-count update below.
                Response.Write(_build)
                iPrintCount = iPrintCount + 1
                ObjBLL.UpdateBillForPrint(BmcSlno, iPrintCount + 1)
            End If
        Catch ex As Exception
            ' Failures are logged with the method name and request URL and are not rethrown. Since
            ' the write happens only at the end, a failed bill leaves the response empty.
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Prints a medicine-return slip for the MRCSLNO request value. When NewBill is "Y", it then
    ''' prints a second document: the original pharmacy bill recalculated from the balance
    ''' quantities left after the return. Both parts follow the page and footer scheme of PrintBill
    ''' but keep their own counters. The GST flag and GSTIN come from the multi-hospital record for
    ''' the session's hospital.
    ''' </summary>
    Private Sub PrintMedicineReturn()

        Dim ObjMedicineBll As New MedicineReturnBLL
        Dim _dtMedicineBll As New DataTable
        Dim _build As New Text.StringBuilder()
        Dim _sBmcSlno As String = ""
        Dim _counter As Integer
        Dim _countername As String
        Dim _p As Integer
        Dim _slno As Integer
        Dim _sLineno As Integer = 0
        Dim _sMRCSlno As String
        Dim _lineCount As Integer = 0

        Dim _TotalCessAmt As Decimal = 0.0
        Dim _TotalGSTAmt As Decimal = 0.0
        Dim _LineAmount As Decimal = 0.0
        Dim _TotalRate As Decimal = 0.0
        Dim slProcessCount1 As Integer = 0
        Dim _pageno As Integer = 1

        Dim slcount As Integer = 0
        Try
            ' The number of decimals comes from the hospital record Page_Load loaded, as in
            ' PrintBill.
            Dim DecimalPlaces As Decimal = Convert.ToDecimal(_HospitalDto.HospitalDecimal)
            _countername = Request("CounterName")
            Dim UserName As String = Request("UserName")
            _sMRCSlno = Request("MRCSLNO")

            ' Return rows supply both the header (first row only) and the item lines. The whole
            ' slip is skipped when there are none.
            _dtMedicineBll = ObjMedicineBll.GetMedicineReturnDetailsForPrint(_sMRCSlno)
            Dim _dt As New DataTable
            Dim GSTValue As String = ""
            Dim IsGST As String = "N"
            Dim PatIpOpMode As String = "N"
            ' With no multi-hospital record, IsGST stays "N" and the slip uses the non-GST layout
            ' with no GSTIN.
            _dt = ObjMedicineBll.GetMultiHospitalDetails(Session("HoCode"))
            If _dt.Rows.Count > 0 Then
                IsGST = _dt.Rows(0).Item("MHC_GST").ToString()
                GSTValue = _dt.Rows(0).Item("MHC_GSTIN").ToString()
                PatIpOpMode = IIf(IsDBNull(_dt.Rows(0).Item("MHC_PHTAXCALCINPATIENTMODE")), "N", _dt.Rows(0).Item("MHC_PHTAXCALCINPATIENTMODE"))

            End If


            If _dtMedicineBll.Rows.Count > 0 Then
                Dim Total_Amount As Decimal = 0.0
                Dim vHeadDetails As New DataTable
                vHeadDetails = RegistrationBLL.OpPrinterHead
                Dim lineBackward As Integer = Convert.ToInt32(vHeadDetails.Rows(0).Item("opn_billbackward").ToString())
                Dim lineForward As Integer = Convert.ToInt32(vHeadDetails.Rows(0).Item("opn_billforward").ToString())
                Dim Cacr As String = ""
                ' MRC_CACR "M" marks a complimentary return. Besides the title suffix, it zeroes
                ' the printed refund and replaces the amount in words with "Zero ".
                If _dtMedicineBll.Rows(0).Item("MRC_CACR").ToString() = "M" Then
                    Cacr = " " + "(Complimentary)"
                End If

                ' The original bill's serial is kept for the optional reprint below. It stays an
                ' empty string when the return has no rows.
                _sBmcSlno = _dtMedicineBll.Rows(0).Item("bmc_slno").ToString()
                ' Same reverse feeds and condensed mode as the sale bill.
                For lineno As Integer = 1 To lineBackward
                    _build.AppendLine(Chr(27) + "j" + "1")
                Next

                _build.Append(Chr(27) + Chr(15))
                _build.AppendLine(Space(25) + Chr(27) + "E" + Chr(27) + "W1MEDICINE RETURN BILL" + Cacr + Chr(27) + "F" + Chr(27) + "W0" + Space(20))

                ' As in PrintBill, the GSTIN fills the middle of the line only when GST is on.
                ' Bill No. here shows the return number MR_NO.
                If IsGST = "Y" Then
                    _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(20), _dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString().Trim().PadRight(20)) + "GSTIN :" + GSTValue.PadRight(20) + "Bill No. :" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("MR_NO").ToString()), "".PadRight(26), _dtMedicineBll.Rows(0).Item("MR_NO").ToString().PadRight(26)))
                Else
                    _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(16), _dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString().Trim().PadRight(16)) + "".PadRight(30) + "Bill No. :" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("MR_NO").ToString()), "".PadRight(26), _dtMedicineBll.Rows(0).Item("MR_NO").ToString().PadRight(26)))
                End If


                _build.AppendLine("Patient No. ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("PT_NO").ToString()), "".PadRight(16), _dtMedicineBll.Rows(0).Item("PT_NO").ToString().PadRight(16)) + "Doctor".PadLeft(10) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("DOC_NAME").ToString()), "".PadRight(20), _dtMedicineBll.Rows(0).Item("DOC_NAME").ToString().PadRight(20)) + "Date     :" + _dtMedicineBll.Rows(0).Item("retDate").ToString().PadRight(20))
                If IsGST = "Y" Then
                    _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                    _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Disc.Amt ".PadLeft(11) + "Taxable Amt ".PadLeft(13) + "CGST% ".PadLeft(9) + "CGST ".PadLeft(9) + "SGST% ".PadLeft(11) + "SGST ".PadLeft(9))
                    _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                Else
                    _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                    _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Batch".PadRight(9) + "Exp. date".PadRight(10) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Net Amt ".PadLeft(14))
                    _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                End If

                Dim dr As DataRow
                ' Same pagination as PrintBill: _slno grows by 2 per row and a page break follows
                ' every third row, with _lineCount playing the part of j in the footer spacing.
                For Each dr In _dtMedicineBll.Select()
                    _counter = _counter + 1
                    _slno = _slno + 2
                    ' Each amount field is read as text formatted to DecimalPlaces. The CGST and
                    ' SGST strings are converted back to Decimal when they are compared, added and
                    ' summed below.
                    Dim detlmrnamount As String = FormatNumber(IIf(IsDBNull(dr("detlmrnamount").ToString()), 0, dr("detlmrnamount").ToString()), DecimalPlaces)
                    Dim detldiscamt As String = FormatNumber(IIf(IsDBNull(dr("detldiscamt").ToString()), 0, dr("detldiscamt").ToString()), DecimalPlaces)
                    Dim detlsaletax As String = FormatNumber(IIf(IsDBNull(dr("MRN_SALETAX").ToString()), 0, dr("MRN_SALETAX").ToString()), DecimalPlaces)
                    Dim itemamount As String = FormatNumber(IIf(IsDBNull(dr("ITN_MRP").ToString()), 0, dr("ITN_MRP").ToString()), DecimalPlaces)
                    Dim itemcess As String = FormatNumber(IIf(IsDBNull(dr("mrn_cess").ToString()), 0, dr("mrn_cess").ToString()), DecimalPlaces)
                    Dim cgstper As String = FormatNumber(IIf(IsDBNull(dr("MRN_CGSTPER").ToString()), 0, dr("MRN_CGSTPER").ToString()), DecimalPlaces)
                    Dim cgstamt As String = FormatNumber(IIf(IsDBNull(dr("MRN_CGSTAMT").ToString()), 0, dr("MRN_CGSTAMT").ToString()), DecimalPlaces)
                    Dim sgstper As String = FormatNumber(IIf(IsDBNull(dr("MRN_SGSTPER").ToString()), 0, dr("MRN_SGSTPER").ToString()), DecimalPlaces)
                    ' Negative CGST or SGST amounts are printed and summed as 0, so a negative tax
                    ' value cannot lower the refund total. The same rule applies to SGST just
                    ' below.
                    If Convert.ToDecimal(cgstamt) < 0 Then
                        cgstamt = 0
                    End If
                    Dim sgstamt As String = FormatNumber(IIf(IsDBNull(dr("MRN_SGSTAMT").ToString()), 0, dr("MRN_SGSTAMT").ToString()), DecimalPlaces)
                    If Convert.ToDecimal(sgstamt) < 0 Then
                        sgstamt = 0
                    End If
                    Dim detldisamt As Object = IIf(IsDBNull(dr("detldiscamt").ToString()), FormatNumber(0, DecimalPlaces), dr("detldiscamt").ToString())
                    Dim expirationDate As Object = IIf(IsDBNull(dr("ITD_EXPDATE").ToString()), "", dr("ITD_EXPDATE").ToString().Trim())
                    Dim TaxOnNet As Object = IIf(IsDBNull(dr("MRC_TAXONNET").ToString()), "N", dr("MRC_TAXONNET").ToString())

                    Dim Gnettotal As Decimal = 0.0

                    ' With GST, the row total is the return amount plus CGST and SGST, for example
                    ' 100.00 + 6.00 + 6.00 = 112.00. Without GST it is the return amount alone.
                    If IsGST = "Y" Then
                        _LineAmount = Convert.ToDecimal(detlmrnamount)
                        Gnettotal = Decimal.Add(Decimal.Add(_LineAmount, Convert.ToDecimal(cgstamt)), Convert.ToDecimal(sgstamt))
                    Else
                        _LineAmount = detlmrnamount
                        Gnettotal = _LineAmount


                    End If

                    Dim exp As String = ""
                    ' Expiry is shortened to MM/YY for the GST batch line, as in PrintBill.
                    If expirationDate <> "" Then
                        Dim mon As String = Month(expirationDate).ToString().PadLeft(2, "0")
                        Dim yr As String = Year(expirationDate).ToString.Substring(2, 2)
                        exp = mon + "/" + yr
                    End If
                    ' The GST line uses the same column widths as the GST header and adds a second
                    ' line for batch and expiry. The non-GST line puts them inline.
                    If IsGST = "Y" Then
                        _build.AppendLine(_counter.ToString.PadRight(3) + IIf(IsDBNull(dr("ITC_DESC").ToString()), "".PadRight(20), TrimData(dr("ITC_DESC").ToString(), 20).PadRight(20)) + IIf(IsDBNull(dr("detlqty").ToString()), "".PadRight(5), dr("detlqty").ToString().PadLeft(5)) + IIf(IsDBNull(dr("detlLoose").ToString()), "".PadRight(5), dr("detlLoose").ToString().PadLeft(5)) + itemamount.Trim().PadLeft(10) + detldisamt.ToString().PadLeft(11) + _LineAmount.ToString().PadLeft(13) + cgstper.PadLeft(8) + cgstamt.PadLeft(10) + sgstper.PadLeft(10) + sgstamt.PadLeft(10))
                        _build.AppendLine("".PadRight(3) + "Batch:".PadRight(0) + IIf(IsDBNull(dr("ITC_BATCHNO").ToString()), "".PadLeft(10), dr("ITC_BATCHNO").ToString().Trim().PadRight(5)) + "Expiry:".PadLeft(3) + exp.PadRight(3))
                    Else
                        _build.AppendLine(_counter.ToString.PadRight(3) + IIf(IsDBNull(dr("ITC_DESC").ToString()), "".PadRight(20), TrimData(dr("ITC_DESC").ToString(), 20).PadRight(20)) + IIf(IsDBNull(dr("ITC_BATCHNO").ToString()), "".PadRight(10), dr("ITC_BATCHNO").ToString().Trim().PadRight(10)) + IIf(IsDBNull(dr("ITD_EXPDATE").ToString()), "".PadRight(10), dr("ITD_EXPDATE").ToString().Trim().PadRight(10)) + IIf(IsDBNull(dr("detlqty").ToString()), "".PadRight(5), dr("detlqty").ToString().PadLeft(5)) + IIf(IsDBNull(dr("detlLoose").ToString()), "".PadRight(5), dr("detlLoose").ToString().PadLeft(5)) + itemamount.Trim().PadLeft(7) + " " + _LineAmount.ToString().PadLeft(15))
                    End If
                    ' Total_Amount sums the row totals and is both the footer total and the source
                    ' of the refund and the amount in words.
                    _TotalGSTAmt = Decimal.Add(_TotalGSTAmt, Decimal.Add(Convert.ToDecimal(cgstamt), Convert.ToDecimal(sgstamt)))
                    Total_Amount = Decimal.Add(Total_Amount, Gnettotal)
                    _TotalCessAmt = _TotalCessAmt + itemcess

                    ' _pageno starts at 1 and is raised before printing, so the first mid-slip
                    ' break reads "Page 2".
                    If Not _dtMedicineBll.Rows.Count = _counter And _slno = 6 Then
                        _pageno += 1
                        _build.AppendLine("".PadRight(30) + "    " + "To be Continued ..." + "Page " & _pageno & "  ".PadRight(40) + "".PadRight(30))
                        _build.AppendLine("")

                    End If

                    ' On the last row the footer is scheduled. Padding to 6 and forcing _slno to 6
                    ' work as in PrintBill, with _lineCount left at 7 after its padding loop.
                    If _dtMedicineBll.Rows.Count = _counter And _slno <= 2 Then
                        slProcessCount1 = 1
                        _lineCount = _slno
                    ElseIf _dtMedicineBll.Rows.Count = _counter And _slno > 2 Then
                        _lineCount = _slno
                        For _lineCount = _slno To 6
                            _build.AppendLine("")

                        Next
                        _slno = 6
                        slProcessCount1 = 1
                    End If

                    ' 14 - (6 + 6) + 8 = 10 blank lines, then the Continued marker and a repeat of
                    ' the patient, doctor and column headers, in the GST or non-GST form. _slno
                    ' then restarts at 0.
                    If _slno = 6 Then
                        slcount = 14 - (6 + _slno)
                        slcount = slcount + 2 + 6
                        Dim slLineIteration As Integer = 1
                        For slLineIteration = 1 To slcount
                            _build.AppendLine("")
                        Next
                        _build.AppendLine("".PadRight(30) + "       Continued ... ".PadRight(40) + "".PadRight(30))
                        If IsGST = "Y" Then
                            _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(20), _dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString().Trim().PadRight(20)) + "GSTIN :" + GSTValue.PadRight(20) + "Bill No. :" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("BM_NO").ToString()), "".PadRight(26), _dtMedicineBll.Rows(0).Item("BM_NO").ToString().PadRight(26)))
                        Else
                            _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(16), _dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString().Trim().PadRight(16)) + "".PadRight(30) + "Bill No. :" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("BM_NO").ToString()), "".PadRight(26), _dtMedicineBll.Rows(0).Item("BM_NO").ToString().PadRight(26)))
                        End If
                        _build.AppendLine("Patient No. ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("PT_NO").ToString()), "".PadRight(16), _dtMedicineBll.Rows(0).Item("PT_NO").ToString().PadRight(16)) + "Doctor".PadLeft(10) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("DOC_NAME").ToString()), "".PadRight(20), _dtMedicineBll.Rows(0).Item("DOC_NAME").ToString().PadRight(20)) + "Date     :" + _dtMedicineBll.Rows(0).Item("retDate").ToString().PadRight(20))
                        If IsGST = "Y" Then
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Disc.Amt ".PadLeft(11) + "Taxable Amt ".PadLeft(13) + "CGST% ".PadLeft(9) + "CGST ".PadLeft(9) + "SGST% ".PadLeft(11) + "SGST ".PadLeft(9))
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                        Else
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Batch".PadRight(9) + "Exp. date".PadRight(10) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Net Amt ".PadLeft(14))
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                        End If
                        _slno = 0
                    End If


                    ' Footer: the total line, the amount in words, then the user and counter line
                    ' ending with the bold double-width refund.
                    If slProcessCount1 = 1 Then
                        If IsGST = "Y" Then
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("".PadLeft(20) + "".PadLeft(6) + "Total Amount(Tax.amt+GST) : ".PadLeft(14) + FormatNumber(Total_Amount, DecimalPlaces).PadLeft(13) + "".PadLeft(6) + "GST(CGST+SGST) : ".PadLeft(20) + _TotalGSTAmt.ToString().PadLeft(12))
                        Else
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("".PadLeft(40) + "Total : ".PadLeft(20) + FormatNumber(Total_Amount, DecimalPlaces).PadLeft(16))
                        End If
                        ' The refund on the right is 0 for complimentary returns. Otherwise it is
                        ' Total_Amount rounded to a whole number by Math.Round, which sends halves
                        ' to the even neighbour: 244.50 gives 244 and 245.50 gives 246. GetRound's
                        ' counter rules are not applied to returns.
                        Dim retAmount As Decimal = 0.0
                        If dr("MRC_CACR").ToString() = "M" Then
                            retAmount = 0.0
                        Else
                            retAmount = Math.Round(Convert.ToDouble(Total_Amount), 0)
                        End If
                        ' The words come from Total_Amount's text, converted to a whole number
                        ' when passed to GetInWords's Long parameter, not from retAmount. For
                        ' complimentary returns they are then replaced with "Zero ".
                        Dim GetInString = GetInWords(Total_Amount.ToString())

                        If dr("MRC_CACR") = "M" Then
                            GetInString = "Zero "
                        End If

                        _build.AppendLine("In words : " + GetInString)
                        If IsGST = "Y" Then
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("User : " + IIf(IsDBNull(UserName), "".PadRight(11), UserName.PadRight(11)) + "Counter :".PadLeft(24) + IIf(IsDBNull(_countername), "".PadRight(20), _countername.PadRight(20)) + Chr(27) + "E" + Chr(27) + "W1" + FormatNumber(retAmount, DecimalPlaces).PadLeft(19) + Chr(27) + "F" + Chr(27) + "W0")

                        Else
                            _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            _build.AppendLine("User : " + IIf(IsDBNull(UserName), "".PadRight(30), UserName.PadRight(11)) + "Counter :".PadLeft(15) + IIf(IsDBNull(_countername), "".PadRight(20), _countername.PadRight(20)) + Chr(27) + "E" + Chr(27) + "W1" + FormatNumber(retAmount, DecimalPlaces).PadLeft(19) + Chr(27) + "F" + Chr(27) + "W0")
                        End If

                        ' Footer spacing is 14 - (_lineCount + 10) + 2 blank lines: 4 when the
                        ' last item opened a page, and none when padding left _lineCount at 7.
                        Dim slLineIteration1 As Integer = 0
                        slLineIteration1 = 14 - (_lineCount + 5 + 5)
                        slLineIteration1 = slLineIteration1 + 2
                        For slLineIteration1 = 1 To slLineIteration1
                            _build.AppendLine("")

                        Next
                    End If

                    ' _lineCount is cleared only after the footer has used it, and only when a
                    ' page break has just restarted _slno.
                    If _slno = 0 Then
                        _lineCount = 0

                    End If

                Next
                ' Trailing blank lines as set by opn_billforward, then DC2 to cancel condensed
                ' mode.
                For _p = 1 To lineForward
                    _build.AppendLine("")

                Next
                _build.AppendLine(Chr(18)) ' For Epson Printer.
                ' The return slip is written before the optional reprint, so both documents leave
                ' in the same response, one after the other.
                Response.Write(_build)
            End If

            ' The slip has already been written, so clearing the builder lets the reprint reuse it
            ' without sending the slip a second time.
            _build.Clear()

            ' The reprint header below takes patient, doctor, bill number, date and Tin number
            ' from the first return row. It therefore relies on the return query having returned
            ' rows; otherwise the exception is logged.
            If Request("NewBill") = "Y" Then
                Dim billdata As New DataTable
                ' Rows are the original bill's items for the serial kept above, each carrying its
                ' balance quantity. No reprint is produced when none come back.
                billdata = ObjMedicineBll.GetMedicineReturnSplitBill(_sBmcSlno)
                If (billdata.Rows.Count > 0) Then
                    Dim dtheaddetails As New DataTable
                    Dim billcounter As Integer = 0
                    _sLineno = 0
                    Dim sProcessCount As Integer = 0
                    Dim sLineCount As Integer = 0
                    dtheaddetails = RegistrationBLL.OpPrinterHead
                    Dim lineBackward As Integer = Convert.ToInt32(dtheaddetails.Rows(0).Item("opn_billbackward").ToString())
                    Dim lineForward As Integer = Convert.ToInt32(dtheaddetails.Rows(0).Item("opn_billforward").ToString())
                    ' Integer and Decimal locals set to Nothing start at zero.
                    Dim pageno As Integer = Nothing

                    Dim countervalue As Integer = Nothing
                    Dim ItemNetRate As Decimal = Nothing
                    Dim ItemBreakRate As Decimal = Nothing

                    Dim ltotal_amount As Decimal = Nothing
                    Dim lgross_amount As Decimal = Nothing
                    Dim totalrate As Decimal = Nothing
                    Dim TotalSaleTax As Decimal = Nothing
                    Dim TotalLineRate As Decimal = Nothing
                    Dim TotalDiscAmt As Decimal = Nothing
                    Dim Cacr As String = ""
                    ' The complimentary suffix on the reprint comes from the original bill's
                    ' BMC_CACR, not from the return's MRC_CACR.
                    If billdata.Rows(0).Item("BMC_CACR").ToString() = "M" Then
                        Cacr = "(Complimentary)"
                    End If

                    ' The return loop above added to _TotalGSTAmt and _TotalCessAmt, so the
                    ' reprint totals are zeroed before its own loop starts. _pageno is not reset,
                    ' so continuation page numbers carry on from the slip.
                    _TotalRate = 0.0
                    _TotalCessAmt = 0.0
                    _TotalGSTAmt = 0.0
                    TotalLineRate = 0.0

                    ' The reprint always starts with six blank lines instead of the printer-head
                    ' reverse feeds. pageno serves only as this loop's counter.
                    For pageno = 1 To 6
                        _build.AppendLine("")
                    Next
                    _build.Append(Chr(27) + Chr(15))
                    ' Title line as on the sale bill, with the Tin number taken from the return
                    ' row.
                    _build.AppendLine("Tin No : " + _dtMedicineBll.Rows(0).Item("PHC_TINNUMBER").ToString() + Space(25) + Chr(27) + "E" + Chr(27) + "W1PHARMACY BILL" + Cacr + IIf(countervalue > 1, "(Duplicate)", "") + Chr(27) + "F" + Chr(27) + "W0" + Space(20))
                    If IsGST = "Y" Then

                        _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(20), _dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString().Trim().PadRight(20)) + "GSTIN :" + GSTValue.PadRight(20) + "Bill No. :" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("BM_NO").ToString()), "".PadRight(26), _dtMedicineBll.Rows(0).Item("BM_NO").ToString().PadRight(26)))
                    Else
                        _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(16), _dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString().Trim().PadRight(16)) + "".PadRight(30) + "Bill No. :" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("BM_NO").ToString()), "".PadRight(26), _dtMedicineBll.Rows(0).Item("BM_NO").ToString().PadRight(26)))
                    End If

                    _build.AppendLine("Patient No. ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("PT_NO").ToString()), "".PadRight(16), _dtMedicineBll.Rows(0).Item("PT_NO").ToString().PadRight(16)) + "Doctor".PadLeft(10) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("DOC_NAME").ToString()), "".PadRight(20), _dtMedicineBll.Rows(0).Item("DOC_NAME").ToString().PadRight(20)) + "Date     :" + _dtMedicineBll.Rows(0).Item("retDate").ToString().PadRight(20))
                    If IsGST = "Y" Then
                        _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                        _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Disc.Amt ".PadLeft(11) + "Taxable Amt ".PadLeft(13) + "CGST% ".PadLeft(9) + "CGST ".PadLeft(9) + "SGST% ".PadLeft(11) + "SGST ".PadLeft(9))
                        _build.AppendLine("-------------------------------------------------------------------------------------------------------------")

                    Else
                        _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                        _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Batch".PadRight(9) + "Exp. date".PadRight(10) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Net Amt ".PadLeft(14))
                        _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                    End If
                    billcounter = 0
                    _counter = 0
                    ' billcounter and _counter are both reset to 0 and raised together, so either
                    ' can be compared with the row count. _sLineno and sLineCount follow the same
                    ' pagination as PrintBill.
                    For Each dr1 As DataRow In billdata.Select
                        billcounter = billcounter + 1
                        _counter = _counter + 1
                        _sLineno = _sLineno + 2

                        Dim qty As Double = 0.0
                        Dim looseqty As Double = 0.0
                        ' The printed quantities are what remains after the return: sold minus
                        ' returned, for whole units and loose pieces separately. For example, 10
                        ' sold and 3 returned prints 7.
                        qty = Convert.ToDouble(IIf(IsDBNull(dr1("BDN_QTY").ToString()), "", dr1("BDN_QTY").ToString())) - Convert.ToDouble(IIf(IsDBNull(dr1("BDN_RETQTY").ToString()), "", dr1("BDN_RETQTY").ToString()))
                        looseqty = Convert.ToDouble(IIf(IsDBNull(dr1("BDN_LOOSE").ToString()), "", dr1("BDN_LOOSE").ToString())) - Convert.ToDouble(IIf(IsDBNull(dr1("BDN_RETLOS").ToString()), "", dr1("BDN_RETLOS").ToString()))

                        ' Pricing uses BAL_QTY instead. Its whole part is the unit count and its
                        ' digits after the point are the loose count: 5.3 gives 5 units and, after
                        ' the point is removed from "0.3", 3 loose pieces. A whole number gives 0
                        ' loose pieces.
                        Dim balanceQty As Object = dr1("BAL_QTY")
                        Dim tablets_Qty As Object = Math.Truncate(balanceQty)
                        Dim looseBalance As Object = balanceQty - tablets_Qty

                        looseBalance = Trim(looseBalance.ToString()).Replace(".", "")
                        ' Same MRP-type pricing as PrintBill, with the box and pack columns in
                        ' place of ITN_PACK and ITN_STRIP: "B" divides by both, and other non-"N"
                        ' types divide by pack only.
                        If dr1("itc_mrpType") = "N" Then
                            ItemNetRate = FormatNumber(Convert.ToDouble(dr1("ITN_MRP")) * Convert.ToDouble(tablets_Qty), DecimalPlaces)

                        ElseIf dr1("itc_mrpType") = "B" Then
                            ItemNetRate = FormatNumber(Convert.ToDouble(dr1("ITN_MRP")) / Convert.ToDouble(dr1("box")) / Convert.ToDouble(dr1("pack")) * Convert.ToDouble(tablets_Qty.ToString()), DecimalPlaces)
                        Else
                            ItemNetRate = FormatNumber(Convert.ToDouble(dr1("ITN_MRP")) / Convert.ToDouble(dr1("pack")) * Convert.ToDouble(tablets_Qty.ToString()), DecimalPlaces)

                        End If


                        ' Same breaksize rule as PrintBill: a breakable item with no positive
                        ' break quantity splits into one piece.
                        Dim breaksize As Integer = 0
                        If dr1("PBC_ITC_BREAKABLE") = "Y" And Convert.ToDecimal(dr1("PBN_ITN_BREAKQTY")) <= 0 Then

                            breaksize = 1
                        Else

                            breaksize = dr1("PBN_ITN_BREAKQTY")
                        End If

                        ' Loose pieces are priced only when the item is breakable and the loose
                        ' count taken from BAL_QTY is positive. The rate is divided by breaksize
                        ' as in PrintBill, and is 0 otherwise.
                        If Convert.ToDecimal(looseBalance) > 0 And dr1("PBC_ITC_BREAKABLE") = "Y" Then
                            If (dr1("itc_mrpType") = "N") Then
                                ItemBreakRate = FormatNumber(Convert.ToDouble(dr1("ITN_MRP") / breaksize) * Convert.ToDouble(looseBalance), DecimalPlaces)
                            ElseIf (dr1("itc_mrpType") = "B") Then
                                ItemBreakRate = FormatNumber(Convert.ToDouble(dr1("ITN_MRP")) / Convert.ToDouble(dr1("box")) / Convert.ToDouble(dr1("pack")) / breaksize * Convert.ToDouble(looseBalance.ToString()), DecimalPlaces)

                            Else
                                ItemBreakRate = FormatNumber(Convert.ToDouble(dr1("ITN_MRP")) / Convert.ToDouble(dr1("pack")) * (Convert.ToDouble(looseBalance.ToString()) / breaksize), DecimalPlaces)

                            End If
                        Else
                            ItemBreakRate = 0.0
                        End If


                        Dim retSaleTax As Double = 0.0
                        Dim retCessAmt As Double = 0.0
                        ' Looks up the return's tax row for this item code. When there is none,
                        ' the returned sale tax, cess and discount percentage stay 0.
                        Dim dtReturnTax As DataTable = ObjMedicineBll.GetMedicineReturnSplitBillTax(_sMRCSlno, dr1("it_code"))
                        Dim retCGSTAmt As Integer = 0
                        Dim retSGSTAmt As Integer = 0
                        Dim leachDisamt As Decimal = 0.0
                        Dim retDiscPer As Decimal = 0
                        If dtReturnTax.Rows.Count > 0 Then
                            retSaleTax = IIf(IsDBNull(dtReturnTax.Rows(0).Item("MRN_SALETAX")), 0, Convert.ToDecimal(dtReturnTax.Rows(0).Item("MRN_SALETAX")))
                            retCessAmt = IIf(IsDBNull(dtReturnTax.Rows(0).Item("MRN_CESS")), 0, Convert.ToDecimal(dtReturnTax.Rows(0).Item("MRN_CESS")))
                            retCGSTAmt = IIf(IsDBNull(dtReturnTax.Rows(0).Item("MRN_CGSTAMT")), 0, Convert.ToDecimal(dtReturnTax.Rows(0).Item("MRN_CGSTAMT")))
                            retSGSTAmt = IIf(IsDBNull(dtReturnTax.Rows(0).Item("MRN_SGSTAMT")), 0, Convert.ToDecimal(dtReturnTax.Rows(0).Item("MRN_SGSTAMT")))
                            retDiscPer = IIf(IsDBNull(dtReturnTax.Rows(0).Item("MRN_DISPER")), 0, Convert.ToDecimal(dtReturnTax.Rows(0).Item("MRN_DISPER")))
                        End If

                        ' Sale tax and cess for the reprint are the billed values minus the
                        ' returned values. The sale-tax difference is summed into TotalSaleTax.
                        Dim vSaleTax As Double = FormatNumber(IIf(IsDBNull(dr1("BMN_SALETAX")), "0".PadLeft(5), dr1("BMN_SALETAX")), DecimalPlaces) - FormatNumber(retSaleTax, DecimalPlaces)
                        Dim vitemamount As String = FormatNumber(IIf(IsDBNull(dr1("ITN_MRP").ToString()), 0, dr1("ITN_MRP")), DecimalPlaces)
                        Dim vitemcess As Double = FormatNumber(IIf(IsDBNull(dr1("bmn_cess")), 0, dr1("bmn_cess")), DecimalPlaces) - FormatNumber(retCessAmt, DecimalPlaces)
                        Dim vCacr As String = dr1("BMC_CACR").ToString()
                        Dim vCGSTPer As String = FormatNumber(IIf(IsDBNull(dr1("BDN_CGSTPER").ToString()), 0, dr1("BDN_CGSTPER").ToString()), DecimalPlaces)
                        Dim vCGSTAmt As String = FormatNumber(IIf(IsDBNull(dr1("BDN_CGSTAMT").ToString()), 0, dr1("BDN_CGSTAMT").ToString()), DecimalPlaces)
                        Dim vSGSTPer As String = FormatNumber(IIf(IsDBNull(dr1("BDN_SGSTPER").ToString()), 0, dr1("BDN_SGSTPER").ToString()), DecimalPlaces)
                        Dim vSGSTAmt As String = FormatNumber(IIf(IsDBNull(dr1("BDN_SGSTAMT").ToString()), 0, dr1("BDN_SGSTAMT").ToString()), DecimalPlaces)
                        Dim vTaxOnNet As Object = IIf(IsDBNull(dr1("BDC_TAXONNET").ToString()), "N", dr1("BDC_TAXONNET").ToString())
                        Dim vSalePer As Object = IIf(IsDBNull(dr1("TXN_SALPER").ToString()), "0", dr1("TXN_SALPER").ToString())
                        TotalSaleTax = Decimal.Add(TotalSaleTax, Convert.ToDecimal(vSaleTax))

                        ' The gross line value is unit rate plus loose rate, and the return's
                        ' discount percentage is applied to it: 200.00 at 10% gives a discount of
                        ' 20.00. GST bills deduct it from the taxable amount only when
                        ' BDC_TAXONNET is "Y"; non-GST bills always deduct it.
                        ltotal_amount = FormatNumber(Decimal.Add(ItemNetRate, ItemBreakRate).ToString().Replace(",", ""), DecimalPlaces)
                        lgross_amount = ltotal_amount

                        leachDisamt = (Decimal.Multiply(ltotal_amount, retDiscPer)) / 100
                        If IsGST = "Y" Then

                            If vTaxOnNet = "Y" Then

                                ltotal_amount = Decimal.Subtract(ltotal_amount, leachDisamt)

                            End If

                        Else

                            ltotal_amount = Decimal.Subtract(ltotal_amount, leachDisamt)

                        End If

                        Dim lSaleTaxAmt As Decimal = 0.0
                        If (vCacr = "I") Then
                            If (PatIpOpMode = "Y") Then

                                If vTaxOnNet = "Y" Then
                                    lSaleTaxAmt = ltotal_amount * Convert.ToDouble(vSalePer) / 100
                                Else
                                    lSaleTaxAmt = lgross_amount * Convert.ToDouble(vSalePer) / 100
                                End If
                            Else
                                lSaleTaxAmt = 0.0

                            End If
                        Else
                            If vTaxOnNet = "Y" Then
                                lSaleTaxAmt = ltotal_amount * Convert.ToDouble(vSalePer) / 100
                            Else
                                lSaleTaxAmt = lgross_amount * Convert.ToDouble(vSalePer) / 100
                            End If
                        End If

                        ' CGST and SGST are recalculated on the taxable amount from the bill's
                        ' percentages instead of using the stored amounts: 180.00 at 6% gives
                        ' 10.80 each. Negative results are printed and summed as 0.
                        vCGSTAmt = FormatNumber(Convert.ToDouble(ltotal_amount) * CDbl(vCGSTPer) / 100, DecimalPlaces)
                        vSGSTAmt = FormatNumber(Convert.ToDouble(ltotal_amount) * CDbl(vSGSTPer) / 100, DecimalPlaces)
                        If Convert.ToDecimal(vCGSTAmt) < 0 Then
                            vCGSTAmt = 0
                        End If

                        If Convert.ToDecimal(vSGSTAmt) < 0 Then
                            vSGSTAmt = 0
                        End If

                        Dim lGSTAmt As Decimal = Decimal.Add(Convert.ToDecimal(vCGSTAmt), Convert.ToDecimal(vSGSTAmt))

                        ' The line total is gross plus GST minus discount, for example 200.00 +
                        ' 21.60 - 20.00 = 201.60. This is the amount the non-GST layout prints.
                        totalrate = FormatNumber(Convert.ToDouble(Decimal.Add(Decimal.Add(ItemNetRate, ItemBreakRate), lGSTAmt)) - Convert.ToDouble(leachDisamt), DecimalPlaces)
                        TotalLineRate = Decimal.Add(TotalLineRate, totalrate)

                        Dim expirationDate As Object
                        expirationDate = IIf(IsDBNull(dr1("ITD_EXPDATE").ToString()), "", dr1("ITD_EXPDATE").ToString().Trim())
                        Dim exp As String = ""
                        ' Expiry is shortened to MM/YY for the GST batch line. The non-GST line
                        ' prints the stored text.
                        If expirationDate <> "" Then
                            Dim mon As String = Month(expirationDate).ToString().PadLeft(2, "0")
                            Dim yr As String = Year(expirationDate).ToString.Substring(2, 2)
                            exp = mon + "/" + yr
                        End If


                        ' The GST line prints the remaining quantities, the return discount, the
                        ' taxable amount and the recomputed GST. The non-GST line cuts the batch
                        ' to 10 characters with TrimData.
                        If IsGST = "Y" Then
                            _build.AppendLine(_counter.ToString.PadRight(3) + IIf(IsDBNull(dr1("ITC_DESC").ToString()), "".PadRight(20), TrimData(dr1("ITC_DESC").ToString(), 20).PadRight(20)) + qty.ToString().PadLeft(5) + looseqty.ToString().PadLeft(5) + vitemamount.Trim().PadLeft(10) + leachDisamt.ToString().PadLeft(11) + ltotal_amount.ToString().PadLeft(13) + vCGSTPer.PadLeft(8) + vCGSTAmt.PadLeft(10) + vSGSTPer.PadLeft(10) + vSGSTAmt.PadLeft(10))
                            _build.AppendLine("".PadRight(3) + "Batch:".PadRight(0) + IIf(IsDBNull(dr1("ITC_BATCHNO").ToString()), "".PadLeft(10), dr1("ITC_BATCHNO").ToString().Trim().PadRight(5)) + "Expiry:".PadLeft(3) + exp.PadRight(2))

                        Else
                            _build.AppendLine(_counter.ToString.PadRight(3) + IIf(IsDBNull(dr1("ITC_DESC").ToString()), "".PadRight(20), TrimData(dr1("ITC_DESC").ToString(), 20).PadRight(20)) + IIf(IsDBNull(dr1("ITC_BATCHNO").ToString()), "".PadRight(10), TrimData(dr1("ITC_BATCHNO").ToString(), 10).PadRight(10)) + IIf(IsDBNull(dr1("ITD_EXPDATE").ToString()), "".PadRight(10), dr1("ITD_EXPDATE").ToString().Trim().PadRight(10)) + qty.ToString().PadLeft(5) + looseqty.ToString().PadRight(5) + vitemamount.Trim().PadLeft(5) + " " + totalrate.ToString().PadLeft(15))

                        End If

                        ' _TotalRate sums taxable amount plus GST over all rows and drives the
                        ' printed total, the rounded figure and the words. With GST off, the
                        ' taxable amount already excludes the discount, so _TotalRate equals the
                        ' sum of the printed line totals.
                        _TotalRate = Decimal.Add(Decimal.Add(_TotalRate, ltotal_amount), Decimal.Add(Convert.ToDecimal(vCGSTAmt), Convert.ToDecimal(vSGSTAmt)))
                        _TotalGSTAmt = Decimal.Add(_TotalGSTAmt, Decimal.Add(Convert.ToDecimal(vCGSTAmt), Convert.ToDecimal(vSGSTAmt)))
                        _TotalCessAmt = _TotalCessAmt + vitemcess
                        TotalDiscAmt = TotalDiscAmt + Convert.ToDouble(dr1("detdisamt"))
                        ' Mid-reprint page break after every third item, numbered from the shared
                        ' _pageno.
                        If Not billdata.Rows.Count = billcounter And _sLineno = 6 Then
                            _pageno += 1
                            _build.AppendLine("".PadRight(30) + "    " + "To be Continued ..." + "Page " & _pageno & "  ".PadRight(40) + "".PadRight(30))
                            _build.AppendLine("")
                        End If
                        ' Last-row handling as in PrintBill, with sLineCount in place of j.
                        If billdata.Rows.Count = billcounter And _sLineno <= 2 Then
                            sProcessCount = 1
                            sLineCount = _sLineno
                        ElseIf billdata.Rows.Count = _counter And _sLineno > 2 Then
                            sLineCount = _sLineno
                            For sLineCount = _sLineno To 6
                                _build.AppendLine("")

                            Next
                            _sLineno = 6
                            sProcessCount = 1
                        End If


                        ' 10 blank lines, the Continued marker and repeated headers, then _sLineno
                        ' restarts at 0.
                        If _sLineno = 6 Then
                            slcount = 14 - (6 + _sLineno)
                            slcount = slcount + 2 + 6
                            Dim slLineIteration As Integer = 1
                            For slLineIteration = 1 To slcount
                                _build.AppendLine("")
                            Next
                            _build.AppendLine("".PadRight(30) + "       Continued ... ".PadRight(40) + "".PadRight(30))

                            If IsGST = "Y" Then
                                _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(20), _dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString().Trim().PadRight(20)) + "GSTIN :" + GSTValue.PadRight(20) + "Bill No. :" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("BM_NO").ToString()), "".PadRight(26), _dtMedicineBll.Rows(0).Item("BM_NO").ToString().PadRight(26)))
                            Else
                                _build.AppendLine("Patient Name ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString()), "".PadRight(16), _dtMedicineBll.Rows(0).Item("HOC_PTNAME").ToString().Trim().PadRight(16)) + "".PadRight(30) + "Bill No. :" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("BM_NO").ToString()), "".PadRight(26), _dtMedicineBll.Rows(0).Item("BM_NO").ToString().PadRight(26)))
                            End If
                            _build.AppendLine("Patient No. ".PadRight(13) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("PT_NO").ToString()), "".PadRight(16), _dtMedicineBll.Rows(0).Item("PT_NO").ToString().PadRight(16)) + "Doctor".PadLeft(10) + ":" + IIf(IsDBNull(_dtMedicineBll.Rows(0).Item("DOC_NAME").ToString()), "".PadRight(20), _dtMedicineBll.Rows(0).Item("DOC_NAME").ToString().PadRight(20)) + "Date     :" + _dtMedicineBll.Rows(0).Item("retDate").ToString().PadRight(20))

                            If IsGST = "Y" Then
                                _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                                _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Disc.Amt ".PadLeft(11) + "Taxable Amt ".PadLeft(13) + "CGST% ".PadLeft(9) + "CGST ".PadLeft(9) + "SGST% ".PadLeft(11) + "SGST ".PadLeft(9))
                                _build.AppendLine("-------------------------------------------------------------------------------------------------------------")

                            Else
                                _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                                _build.AppendLine("Sl#".PadRight(3) + "Description".PadRight(20) + "Batch".PadRight(9) + "Exp. date".PadRight(10) + "Qty".PadLeft(5) + " L.Qty".PadLeft(5) + "Rate ".PadLeft(10) + "Net Amt ".PadLeft(14))
                                _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                            End If


                            _sLineno = 0
                        End If


                        ' Footer for the reprint, printed once after its last item.
                        If sProcessCount = 1 Then

                            If IsGST = "Y" Then
                                _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                                _build.AppendLine("".PadLeft(20) + "".PadLeft(6) + "Total Amount(Tax.amt+GST) : ".PadLeft(14) + FormatNumber(_TotalRate, DecimalPlaces).PadLeft(13) + "".PadLeft(6) + "GST(CGST+SGST) : ".PadLeft(20) + _TotalGSTAmt.ToString().PadLeft(12))
                            Else

                                _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                                _build.AppendLine("".PadLeft(40) + "Total : ".PadLeft(20) + FormatNumber(_TotalRate, DecimalPlaces).PadLeft(16))
                            End If

                            ' The payable figure is 0 when BMC_CACR is "M". Otherwise it is
                            ' _TotalRate rounded by Math.Round(Decimal, 0), which also sends
                            ' halves to the even neighbour.
                            Dim Round_Amount As Decimal

                            If dr1("BMC_CACR") = "M" Then
                                Round_Amount = 0.0
                            Else
                                Round_Amount = Math.Round(_TotalRate, 0)
                            End If
                            ' Unlike the return slip, these words come from the rounded figure.
                            ' Complimentary bills get "Zero " instead.
                            Dim GetInString = GetInWords(Round_Amount.ToString())
                            If dr1("BMC_CACR") = "M" Then
                                GetInString = "Zero "
                            End If
                            _build.AppendLine("In words : " + GetInString)
                            If IsGST = "Y" Then
                                _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                                _build.AppendLine("User : " + IIf(IsDBNull(UserName), "".PadRight(11), UserName.PadRight(11)) + "Counter :".PadLeft(24) + IIf(IsDBNull(_countername), "".PadRight(20), _countername.PadRight(20)) + Chr(27) + "E" + Chr(27) + "W1" + FormatNumber(Round_Amount, DecimalPlaces).PadLeft(19) + Chr(27) + "F" + Chr(27) + "W0")

                            Else
                                _build.AppendLine("-------------------------------------------------------------------------------------------------------------")
                                _build.AppendLine("User : " + IIf(IsDBNull(UserName), "".PadRight(11), UserName.PadRight(11)) + "Counter :".PadLeft(15) + IIf(IsDBNull(_countername), "".PadRight(20), _countername.PadRight(20)) + Chr(27) + "E" + Chr(27) + "W1" + FormatNumber(Round_Amount, DecimalPlaces).PadLeft(19) + Chr(27) + "F" + Chr(27) + "W0")
                            End If

                            ' Footer spacing is 14 - (sLineCount + 10) + 2 blank lines, as on the
                            ' other two documents.
                            Dim slLineIteration1 As Integer = 0
                            slLineIteration1 = 14 - (sLineCount + 5 + 5)
                            slLineIteration1 = slLineIteration1 + 2
                            For slLineIteration1 = 1 To slLineIteration1
                                _build.AppendLine("")
                            Next

                        End If
                        If _sLineno = 0 Then
                            sLineCount = 0
                        End If

                    Next
                    ' Trailing opn_billforward blank lines and DC2, as on the slip.
                    For _p = 1 To lineForward
                        _build.AppendLine("")
                    Next

                    _build.AppendLine(Chr(18)) ' For Epson Printer.

                    ' Written as a second block after the return slip, in the same response.
                    Response.Write(_build)
                    countervalue = countervalue + 1

                End If

            End If


        Catch ex As Exception
            ' Logged and not rethrown. Anything already written by the slip stays in the response.
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Applies the counter's rounding rule to an amount passed and returned as text. The rule comes
    ''' from GetPharmacyRoudingDetails for the counter, the session hospital and the first unit
    ''' code. When no rounding row exists, the input comes back unchanged.
    ''' </summary>
    Private Function GetRound(ByVal r_amount As String) As String
        Try
            Dim result As String = "0.00"
            Dim ObjBLL As New PharmacyBLL
            Dim DS As New DataTable
            ' Only the first comma-separated unit code is used, and it is written back to the
            ' ouCode field.
            Dim array As Array = ouCode.Split(",")
            ouCode = (CType(array.GetValue(0), String))
            DS = ObjBLL.GetPharmacyRoudingDetails(phCounterCode, Session("HoCode"), ouCode)
            If DS.Rows.Count > 0 Then
                Dim rType As String = DS.Rows(0).Item("PHC_RNDTYPE").ToString()
                Dim roundTo As Double = Convert.ToDouble(DS.Rows(0).Item("PHN_ROUND").ToString())
                Dim balanceAmount As Decimal = 0.0
                ' The amount is first rounded up to two decimals: 123.371 becomes 123.38.
                r_amount = Math.Ceiling(CType(r_amount, Double) * 100) / 100
                ' PHN_ROUND is held in hundredths, so 50 becomes a step of 0.50.
                roundTo = roundTo * 0.01
                ' A zero amount or a zero step returns at once, before the Mod below.
                If CType(r_amount, Double) = 0 Or roundTo = 0 Then 'Div 0
                    Return r_amount
                End If
                ' balanceAmount is how far the amount lies past the last multiple of the step:
                ' 123.37 Mod 0.50 = 0.37.
                balanceAmount = Math.Round(CType(r_amount, Double) Mod roundTo, 2)
                ' "N" rounds to the nearest step, down below half and up from half: 123.37 becomes
                ' 123.50, since 0.37 is at least 0.25. "F" always goes up unless the amount is
                ' already on a step: 123.37 becomes 123.50. "B" goes down: 123.37 becomes 123.00.
                ' Any other type leaves the two-decimal amount.
                Select Case rType
                    Case "N"
                        If Convert.ToDouble(balanceAmount) < roundTo / 2 Then
                            r_amount = r_amount - Convert.ToDouble(balanceAmount)
                        Else
                            r_amount = CType(r_amount, Double) + (roundTo - Convert.ToDouble(balanceAmount))
                        End If
                    Case "F"
                        If balanceAmount <> 0.0 Then
                            r_amount = CType(r_amount, Double) + (roundTo - Convert.ToDouble(balanceAmount))
                        End If
                    Case "B"
                        If Convert.ToDouble(balanceAmount) <> roundTo Then
                            r_amount = r_amount - Convert.ToDouble(balanceAmount)
                        End If
                End Select
            End If
            Return r_amount.ToString()
        Catch ex As Exception
            ' On an exception it logs and falls through to the end, so the function returns
            ' Nothing.
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Function
    ''' <summary>
    ''' Spells a whole amount in English words with Indian grouping, followed by " Rupees only ".
    ''' The digits are held in a TextBox's Text and picked out by position. Exactly one length
    ''' branch runs. Reading from the right, each branch takes the last two digits, then one
    ''' hundreds digit, then two digits each for Thousand, Lakh and Crore, with a leading Billion
    ''' group for 10 or 11 digits.
    ''' </summary>
    Public Overloads Function GetInWords(ByVal num As Long) As String
        ' Any runtime error inside is ignored and execution continues with the next statement.
        On Error Resume Next

        ' The TextBox only holds the digit string; its Text is read with Len and Mid throughout.
        Dim Dummy As New TextBox

        Dim NumString As String = ""

        'dummy.Text is a textbox
        Dummy.Text = num.ToString()

        ' For more than 11 digits, everything but the last nine is spelled by GetSubInWords, which
        ' ends with " Billions And ". The text is then cut to the last nine digits, so the 9-digit
        ' branch finishes the amount.
        If Len(Dummy.Text) > 11 Then
            NumString = GetSubInWords(Mid(Dummy.Text, 1, Len(Dummy.Text) - 9))

            Dummy.Text = Mid(Dummy.Text, Len(Dummy.Text) - 9 + 1, 9)
        End If

        Dim Temp As Long

        ' Eleven digits split 2-2-2-2-1-2 into Billion, Crore, Lakh, Thousand, Hundred and units.
        If Len(Dummy.Text) = 11 Then
            Temp = Mid(Dummy.Text, 1, 2)

            ' A two-digit group of 20 or more becomes a tens word and a units word, so 47 gives
            ' "Forty Seven". A group from 1 to 19 uses GetTens directly, and 0 adds nothing, not
            ' even its scale word.
            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Billion "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Billion "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Crore "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Crore "
                End If
            End If

            Temp = Mid(Dummy.Text, 5, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Lakh "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 7, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Thousand "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Thousand "
                End If
            End If

            ' The hundreds position is a single digit, so only the GetTens path can apply.
            Temp = Mid(Dummy.Text, 9, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            ' The last two digits carry no scale word. The branch then closes with " Rupees only
            ' ".
            Temp = Mid(Dummy.Text, 10, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If

        ' Ten digits split 1-2-2-2-1-2. For example, 1234567890 gives "One Billion Twenty Three
        ' Crore Forty Five Lakh Sixty Seven Thousand Eight Hundred Ninety  Rupees only ", with two
        ' spaces because GetTens(0) is empty.
        If Len(Dummy.Text) = 10 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Billion "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Billion "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Crore "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Crore "
                End If
            End If

            Temp = Mid(Dummy.Text, 4, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Lakh "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 6, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Thousand "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 8, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 9, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If

        ' Nine digits split 2-2-2-1-2. For example, 123456789 gives "Twelve Crore Thirty Four Lakh
        ' Fifty Six Thousand Seven Hundred Eighty Nine Rupees only ".
        If Len(Dummy.Text) = 9 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Crore "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Crore "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Lakh "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 5, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Thousand "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 7, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 8, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If

        ' Eight digits split 1-2-2-1-2. For example, 12345678 gives "One Crore Twenty Three Lakh
        ' Forty Five Thousand Six Hundred Seventy Eight Rupees only ".
        If Len(Dummy.Text) = 8 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Crore "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Crore "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Lakh "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 4, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Thousand "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 6, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 7, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If

        ' Seven digits split 2-2-1-2. For example, 1234567 gives "Twelve Lakh Thirty Four Thousand
        ' Five Hundred Sixty Seven Rupees only ".
        If Len(Dummy.Text) = 7 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Lakh "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Thousand "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 5, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 6, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If

        ' Six digits split 1-2-1-2. Zero groups are skipped with their scale words, so 100005
        ' gives "One Lakh Five Rupees only ".
        If Len(Dummy.Text) = 6 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Lakh "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Thousand "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 4, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 5, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If

        ' Five digits split 2-1-2. For example, 12345 gives "Twelve Thousand Three Hundred Forty
        ' Five Rupees only ".
        If Len(Dummy.Text) = 5 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Thousand "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 4, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If

        ' Four digits split 1-1-2. For example, 1250 gives "One Thousand Two Hundred Fifty  Rupees
        ' only ", and 1005 gives "One Thousand Five Rupees only ".
        If Len(Dummy.Text) = 4 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Thousand "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If

        ' Three digits split 1-2. For example, 305 gives "Three Hundred Five Rupees only ".
        If Len(Dummy.Text) = 3 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)

                NumString = NumString & " Hundred "
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)

                    NumString = NumString & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If
            NumString = NumString & " Rupees only "
        End If


        ' One or two digits are read as a single group. 0 prints only " Rupees only ", because a
        ' zero group adds no word.
        If Len(Dummy.Text) = 2 Or Len(Dummy.Text) = 1 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString = NumString & GetTwenty(Temp \ 10)

                NumString = NumString & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString = NumString & GetTens(Temp)
                End If
            End If

            NumString = NumString & " Rupees only "
        End If
        If Len(Dummy.Text) = 0 Then
            NumString = ""
        End If

        ' The result keeps the spacing built up by the groups, including the trailing space after
        ' "only".
        Return NumString

    End Function
    ''' <summary>
    ''' Words for 0 to 19. 0 and any value outside that range give an empty string, which is why a
    ''' round tens value such as 50 adds nothing after "Fifty".
    ''' </summary>
    Public Function GetTens(ByVal num As Integer) As String
        On Error Resume Next
        Select Case num
            Case 0 : Return ""
            Case 1 : Return "One"
            Case 2 : Return "Two"
            Case 3 : Return "Three"
            Case 4 : Return "Four"
            Case 5 : Return "Five"
            Case 6 : Return "Six"
            Case 7 : Return "Seven"
            Case 8 : Return "Eight"
            Case 9 : Return "Nine"
            Case 10 : Return "Ten"
            Case 11 : Return "Eleven"
            Case 12 : Return "Twelve"
            Case 13 : Return "Thirteen"
            Case 14 : Return "Fourteen"
            Case 15 : Return "Fifteen"
            Case 16 : Return "Sixteen"
            Case 17 : Return "Seventeen"
            Case 18 : Return "Eighteen"
            Case 19 : Return "Nineteen"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Tens words indexed by the tens digit, so 7 gives "Seventy". Callers pass Temp \ 10 only when
    ''' Temp is at least 20, so the digit is from 2 to 9.
    ''' </summary>
    Public Function GetTwenty(ByVal num As Integer) As String
        On Error Resume Next
        Select Case num
            Case 0 : Return ""
            Case 1 : Return "One"
            Case 2 : Return "Twenty"
            Case 3 : Return "Thirty"
            Case 4 : Return "Forty"
            Case 5 : Return "Fifty"
            Case 6 : Return "Sixty"
            Case 7 : Return "Seventy"
            Case 8 : Return "Eighty"
            Case 9 : Return "Ninety"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Spells the leading digits of amounts longer than 11 digits, using the same digit positions
    ''' as GetInWords. Every branch ends with " Billions And " instead of " Rupees only ", and
    ''' several branches use plural Crores and Lakhs. For example, a leading part of 5 gives "Five
    ''' Billions And ", to which GetInWords appends the spelling of the last nine digits.
    ''' </summary>
    Public Function GetSubInWords(ByVal num As Long) As String
        On Error Resume Next

        Dim Dummy As New TextBox
        Dim NumString1 As String = ""
        'Dummy.Text is a textbox
        Dummy.Text = num.ToString()

        Dim Temp As Long

        ' Eleven digits split 2-2-2-2-1-2, as in GetInWords, before the closing " Billions And ".
        If Len(Dummy.Text) = 11 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Billion "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Billion "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Crores "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Crores "
                End If
            End If

            Temp = Mid(Dummy.Text, 5, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Lakhs "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Lakhs "
                End If
            End If

            Temp = Mid(Dummy.Text, 7, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Thousand "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 9, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 10, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 10 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Billion "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Billion "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Crores "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Crores "
                End If
            End If

            Temp = Mid(Dummy.Text, 4, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Lakhs "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Lakhs "
                End If
            End If

            Temp = Mid(Dummy.Text, 6, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Thousand "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 8, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 9, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 9 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Crores "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Crores "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Lakhs "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Lakhs "
                End If
            End If

            Temp = Mid(Dummy.Text, 5, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Thousand "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 7, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 8, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 8 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Crores "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Crores "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Lakh "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 4, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Thousand "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 6, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 7, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 7 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Lakh "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Thousand "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 5, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 6, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 6 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Lakh "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Lakh "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Thousand "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 4, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 5, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 5 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Thousand "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 4, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 4 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Thousand "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Thousand "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 3, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 3 Then
            Temp = Mid(Dummy.Text, 1, 1)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)

                NumString1 = NumString1 & " Hundred "
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)

                    NumString1 = NumString1 & " Hundred "
                End If
            End If

            Temp = Mid(Dummy.Text, 2, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        ' A one- or two-digit leading part is spelled as a single group. 0 gives only " Billions
        ' And ".
        If Len(Dummy.Text) = 2 Or Len(Dummy.Text) = 1 Then
            Temp = Mid(Dummy.Text, 1, 2)

            If Temp >= 20 Then
                NumString1 = NumString1 & GetTwenty(Temp \ 10)

                NumString1 = NumString1 & " " & GetTens(Temp Mod 10)
            Else
                If Temp > 0 Then
                    NumString1 = NumString1 & GetTens(Temp)
                End If
            End If

            NumString1 = NumString1 & " Billions And "
        End If

        If Len(Dummy.Text) = 0 Then
            NumString1 = ""
        End If

        Return NumString1
    End Function
    ''' <summary>
    ''' Fits a value into a fixed column. A database null gives "". Text longer than limit after
    ''' trimming is cut to limit - 2 characters plus "..", so the result is exactly limit long: a
    ''' 25-character description with limit 20 becomes its first 18 characters followed by "..".
    ''' Shorter text is returned trimmed.
    ''' </summary>
    Public Function TrimData(ByVal Val As Object, ByVal limit As Object) As String

        If IsDBNull(Val) Then
            Return ""
        Else
            If Val.ToString().Trim().Length > limit Then
                Return Val.trim().ToString().Substring(0, limit - 2) + ".."
            Else
                Return Val.ToString().Trim()
            End If
        End If
    End Function
    ''' <summary>
    ''' Writes one tab-separated line per prescribed item, ending each line with CR LF. Each line
    ''' has fifteen fields in fixed order: hospital name, prescription date, patient id, item
    ''' description, dosage text, days, remarks, numeric dosage, strength, unit, route, a fixed
    ''' allergy notice, patient name, expiry and batch. Nothing is written when the bill number is
    ''' empty or no rows come back.
    ''' </summary>
    Public Sub PrintPrescriptionSticker(ByVal sBmcSlno As String, ByVal sRegional As String, ByVal sBillType As String)
        Try
            Dim _dt As New DataTable
            Dim ObjBLL As New PharmacyBLL
            ' An empty bill number returns before any lookup.
            If sBmcSlno = "" Then
                Exit Sub
            End If
            ' The bill number is wrapped in single quotes before it is passed, along with the bill
            ' type, to the sticker query.
            _dt = ObjBLL.GetMedicinePrescriptionSticker("'" + sBmcSlno + "'", sBillType)
            If _dt.Rows.Count > 0 Then
                Dim hodto As New HospitalDto()
                Dim hoBLL As New HospitalBLL()
                Dim criteria As New Criteria()
                ' The hospital name comes from the first hospital record, as in Page_Load, and is
                ' repeated on every line.
                hodto = hoBLL.Retrieve(criteria).ElementAtOrDefault(0)
                Dim response As HttpResponse = Me.Response

                For Each dr As DataRow In _dt.Rows
                    response.Write(hodto.HospitalName.Trim())
                    response.Write(vbTab)
                    ' The prescription date is formatted as dd/MM/yyyy through GenFunction.
                    response.Write(_genFun.GetDateString(dr("drd_Date"), "dd/MM/yyyy"))
                    response.Write(vbTab)
                    response.Write(dr("PatId"))
                    response.Write(vbTab)
                    ' The item description is upper-cased here, and the patient name is converted
                    ' to proper case further down, both with StrConv.
                    response.Write(StrConv(dr("Itc_Desc"), vbUpperCase))
                    response.Write(vbTab)

                    ' For Regional Language
                    If sRegional = "Y" And dr("DSC_DOSAGEREGLANG").ToString() <> "" Then

                        ' The regional-language dosage is used only when it is requested and
                        ' non-empty. Otherwise the Frequency text fills this field, so the field
                        ' count never changes.
                        response.Write(dr("DSC_DOSAGEREGLANG").ToString())

                    Else

                        response.Write(dr("Frequency").ToString())

                    End If

                    response.Write(vbTab)
                    response.Write(dr("Days").ToString())
                    response.Write(vbTab)

                    ' Remarks follow the same rule: regional text when requested and present,
                    ' otherwise Remarks.
                    If sRegional = "Y" And dr("RMC_REMARKREGLANG").ToString() <> "" Then
                        response.Write((dr("RMC_REMARKREGLANG").ToString()))
                    Else
                        response.Write(dr("Remarks").ToString())
                    End If

                    response.Write(vbTab)
                    ' Val keeps only the leading numeric part of the dosage text: "2.5 ml" gives
                    ' 2.5 and an empty value gives 0.
                    response.Write(Val(dr("Dosage").ToString()))
                    response.Write(vbTab)
                    response.Write(dr("Strength").ToString())
                    response.Write(vbTab)
                    response.Write(dr("Uom").ToString())
                    response.Write(vbTab)
                    response.Write(dr("Route").ToString())
                    response.Write(vbTab)
                    ' The same fixed notice appears on every sticker line.
                    response.Write("In case of allergy to report immediately")
                    response.Write(vbTab)
                    response.Write(StrConv(dr("PatientName").ToString(), vbProperCase))
                    response.Write(vbTab)
                    response.Write(dr("ITD_EXPDATE").ToString())
                    response.Write(vbTab)
                    response.Write(dr("ITC_BATCHNO").ToString())
                    ' CR LF ends the record, so the output has one line per row returned by the
                    ' sticker query.
                    response.Write(vbCrLf)

                Next
            End If

        Catch ex As Exception
            ' Logged and not rethrown. Lines written before the failure stay in the response.
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
