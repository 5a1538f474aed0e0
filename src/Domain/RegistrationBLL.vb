Namespace Cylaza.Mediware.CAS.Domain
    Public Class RegistrationBLL
        ' The printer's blank lines before (opn_billbackward) and after (opn_billforward) a bill.
        Public Function OpPrinterHead() As DataTable
            Return GetTable("SELECT opn_billbackward, opn_billforward FROM op_printerhead")
        End Function
    End Class
End Namespace
