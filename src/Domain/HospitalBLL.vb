Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalBLL
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Dim hospitals As New List(Of HospitalDto)
            ' Reads every hospital row in hoc_code order; an empty table gives an empty list.
            For Each row As DataRow In GetTable("SELECT hoc_name, hon_decimal FROM hospital ORDER BY hoc_code").Rows
                ' The row's Object values convert implicitly to the DTO's String and Integer
                ' properties.
                hospitals.Add(New HospitalDto With {.HospitalName = row("hoc_name"), .HospitalDecimal = row("hon_decimal")})
            Next
            Return hospitals
        End Function
    End Class
End Namespace
