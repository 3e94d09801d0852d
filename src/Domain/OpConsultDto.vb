' Declares an empty public class that has no fields, properties or methods.
Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultDto
    End Class
End Namespace
