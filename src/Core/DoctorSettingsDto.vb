Namespace Cylaza.Mediware.CAS.Core
    Public Class DoctorSettingsDto
    End Class
End Namespace
