Namespace Cylaza.Mediware.CAS.Domain
    Public Class SettingsBLL
    End Class
End Namespace
