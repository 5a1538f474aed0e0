Namespace Cylaza.Mediware.CAS.Domain
    Public Class PharmacyBLL
        Public Function GetPrintCount(ByVal bmcSlno As String) As Integer
            Dim bill As DataTable = GetTable("SELECT bmn_printcount FROM bill WHERE bmc_slno = @p0", bmcSlno)
            ' An unknown bill counts as 0 prints; otherwise the stored count converts to Integer.
            Return If(bill.Rows.Count > 0, bill.Rows(0)("bmn_printcount"), 0)
        End Function

        ''' <summary>
        ''' Stores printCount as given, so the caller computes the new count; an unknown bill
        ''' updates nothing and raises no error.
        ''' </summary>
        Public Sub UpdateBillForPrint(ByVal bmcSlno As String, ByVal printCount As Integer)
            Execute("UPDATE bill SET bmn_printcount = @p1 WHERE bmc_slno = @p0", bmcSlno, printCount)
        End Sub

        ' The bill's lines, each with the bill's header columns.
        Public Function PB_BilledDetails(ByVal bmcSlno As String) As DataTable
            ' Lines come in bdn_slno order, with billdate as DD/MM/YYYY text; the inner joins drop
            ' lines without an item or batch row, and the left join keeps a bill that has no
            ' counter.
            Return GetTable("SELECT bmc_cacr, phc_tinnumber, hoc_ptname, bm_no, pt_no, doc_name, to_char(bmd_date, 'DD/MM/YYYY') AS billdate," &
                " itc_desc, itc_mrptype, itn_pack, itn_strip, pbc_itc_breakable, pbn_itn_breakqty, itc_batchno, to_char(itd_expdate, 'YYYY-MM-DD') AS itd_expdate, itn_mrp," &
                " bdn_qty, bdn_loose, bdn_amount, detdisamt, bmn_saletax, bmn_cess, bdn_cgstper, bdn_cgstamt, bdn_sgstper, bdn_sgstamt, bdc_taxonnet" &
                " FROM bill JOIN billdetail USING (bmc_slno) JOIN item USING (it_code) JOIN itembatch USING (it_code, itc_batchno)" &
                " LEFT JOIN pharmacycounter USING (phc_code) WHERE bmc_slno = @p0 ORDER BY bdn_slno", bmcSlno)
        End Function

        Public Function GetDrugLICNo(ByVal counterCode As String) As DataTable
            ' An unknown counter gives an empty table.
            Return GetTable("SELECT phc_druglicno FROM pharmacycounter WHERE phc_code = @p0", counterCode)
        End Function

        Public Function GetPharmacyRoudingDetails(ByVal counterCode As String, ByVal hoCode As String, ByVal ouCode As String) As DataTable
            ' Returns a row only where all three codes match; otherwise the table is empty.
            Return GetTable("SELECT phc_rndtype, phn_round FROM pharmacycounter WHERE phc_code = @p0 AND phc_hocode = @p1 AND phc_oucode = @p2", counterCode, hoCode, ouCode)
        End Function

        ' billNos comes quoted as an SQL IN list ('1','2'): its numbers go in as one array parameter.
        Public Function GetMedicinePrescriptionSticker(ByVal billNos As String, ByVal billType As String) As DataTable
            ' For example, "'1','2'" loses its quotes to become "1,2" and splits into {"1","2"};
            ' an unquoted single number also works; spaces are kept, so "'1', '2'" gives " 2",
            ' which does not equal "2".
            Return GetTable("SELECT drd_date, pt_no AS patid, itc_desc, dsc_dosagereglang, frequency, days, rmc_remarkreglang, remarks, dosage, strength, uom, route," &
                " hoc_ptname AS patientname, to_char(itd_expdate, 'YYYY-MM-DD') AS itd_expdate, itc_batchno" &
                " FROM prescription JOIN bill USING (bmc_slno) JOIN billdetail USING (bmc_slno, bdn_slno) JOIN item USING (it_code) JOIN itembatch USING (it_code, itc_batchno)" &
                " WHERE bmc_slno = ANY(@p0) AND bmc_billtype = @p1 ORDER BY bmc_slno, bdn_slno", billNos.Replace("'", "").Split(","c), billType)
        End Function
    End Class
End Namespace
