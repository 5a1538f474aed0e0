Namespace Cylaza.Mediware.CAS.Domain
    Public Class MedicineReturnBLL
        Public Function GetMultiHospitalDetails(ByVal hoCode As String) As DataTable
            ' Returns the multihospital settings row for one hospital code; an unknown code gives
            ' an empty table.
            Return GetTable("SELECT mhc_gst, mhc_gstin, mhc_phtaxcalcinpatientmode FROM multihospital WHERE mhc_hocode = @p0", hoCode)
        End Function

        ' The return's lines, each with the return's and the original bill's header columns.
        Public Function GetMedicineReturnDetailsForPrint(ByVal mrcSlno As String) As DataTable
            ' Dates come back as text, retdate as DD/MM/YYYY and expiry as YYYY-MM-DD; the inner
            ' joins drop a line whose bill, item or batch row is missing, while the left join
            ' keeps the lines of a bill with no counter, leaving phc_tinnumber NULL; lines follow
            ' mrn_slno.
            Return GetTable("SELECT mrc_cacr, mr_no, to_char(mrd_date, 'DD/MM/YYYY') AS retdate, mrc_taxonnet, bmc_slno, bm_no, hoc_ptname, pt_no, doc_name, phc_tinnumber," &
                " itc_desc, itc_batchno, to_char(itd_expdate, 'YYYY-MM-DD') AS itd_expdate, itn_mrp, detlqty, detlloose, detlmrnamount, detldiscamt," &
                " mrn_saletax, mrn_cess, mrn_cgstper, mrn_cgstamt, mrn_sgstper, mrn_sgstamt" &
                " FROM medreturn JOIN medreturndetail USING (mrc_slno) JOIN bill USING (bmc_slno) LEFT JOIN pharmacycounter USING (phc_code)" &
                " JOIN item USING (it_code) JOIN itembatch USING (it_code, itc_batchno) WHERE mrc_slno = @p0 ORDER BY mrn_slno", mrcSlno)
        End Function

        ' The original bill's lines; BAL_QTY is what remains of each, whole units before the point and loose ones after it.
        Public Function GetMedicineReturnSplitBill(ByVal bmcSlno As String) As DataTable
            ' BAL_QTY joins the two differences as text, e.g. 20 sold, 5 returned and no loose
            ' gives '15' || '.' || '0', that is 15.0; itn_pack and itn_strip come back renamed box
            ' and pack.
            Return GetTable("SELECT bmc_cacr, it_code, itc_desc, itc_mrptype, itn_pack AS box, itn_strip AS pack, pbc_itc_breakable, pbn_itn_breakqty, txn_salper," &
                " itc_batchno, to_char(itd_expdate, 'YYYY-MM-DD') AS itd_expdate, itn_mrp, bdn_qty, bdn_loose, bdn_retqty, bdn_retlos," &
                " ((bdn_qty - bdn_retqty)::text || '.' || (bdn_loose - bdn_retlos)::text)::numeric AS bal_qty," &
                " detdisamt, bmn_saletax, bmn_cess, bdn_cgstper, bdn_cgstamt, bdn_sgstper, bdn_sgstamt, bdc_taxonnet" &
                " FROM bill JOIN billdetail USING (bmc_slno) JOIN item USING (it_code) JOIN itembatch USING (it_code, itc_batchno) WHERE bmc_slno = @p0 ORDER BY bdn_slno", bmcSlno)
        End Function

        Public Function GetMedicineReturnSplitBillTax(ByVal mrcSlno As String, ByVal itCode As String) As DataTable
            ' Returns one row per line of the return that has this item.
            Return GetTable("SELECT mrn_saletax, mrn_cess, mrn_cgstamt, mrn_sgstamt, mrn_disper FROM medreturndetail WHERE mrc_slno = @p0 AND it_code = @p1", mrcSlno, itCode)
        End Function
    End Class
End Namespace
