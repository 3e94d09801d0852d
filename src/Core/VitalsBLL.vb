' Defines a public class that is empty, so it has no state or operations.
Namespace Cylaza.Mediware.CAS.Core
    Public Class VitalsBLL
    End Class
End Namespace
