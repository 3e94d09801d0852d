' Defines a public class with no members, so it stores no data and has no behavior.
Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalSettingsDto
    End Class
End Namespace
