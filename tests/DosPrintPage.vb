' Requests the started page (tests/run starts it) over HTTP.
Public Module DosPrintPage
    Public Function Request(ByVal query As String) As String
        Using client As New System.Net.WebClient With {.Encoding = System.Text.Encoding.UTF8}
            ' Returns the response body decoded as UTF-8, which the regional sticker text needs;
            ' DOSPRINT_URL overrides the local default, and the query is sent unescaped.
            Return client.DownloadString(If(Environment.GetEnvironmentVariable("DOSPRINT_URL"), "http://127.0.0.1:8080/DosPrint.aspx") + "?" + query)
        End Using
    End Function

    Public Function PrintBill(ByVal hospital As String, ByVal bill As String, Optional ByVal user As String = "ANU", Optional ByVal counter As String = "C1") As String
        ' CounterCode is always C1; the counter argument only sets phCounterCode.
        Return Request("ReqType=BL_PrintBill&HCode=" + hospital + "&Bill_SLNO=" + bill + "&CounterCode=C1&CounterName=Main&UserName=" + user + "&phCounterCode=" + counter + "&oucode=OU1")
    End Function

    Public Function PrintMedicineReturn(ByVal hospital As String, ByVal returnNo As String, Optional ByVal newBill As String = "N") As String
        Return Request("ReqType=BL_PrintMedicineReturn&HCode=" + hospital + "&MRCSLNO=" + returnNo + "&CounterName=Main&UserName=ANU&NewBill=" + newBill)
    End Function

    ' The bill that remains after the return, printed after it when NewBill=Y.
    Public Function PrintRemainingBill(ByVal hospital As String, ByVal returnNo As String) As String
        Dim bills As String = PrintMedicineReturn(hospital, returnNo, "Y")
        ' The return's own print carries no "PHARMACY BILL", so the remaining bill starts at the
        ' first one; if none is printed, IndexOf gives -1 and Substring throws.
        Return bills.Substring(bills.IndexOf("PHARMACY BILL"))
    End Function
End Module
