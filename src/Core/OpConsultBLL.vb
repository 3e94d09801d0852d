' Defines an empty public class: it has no fields, properties or methods to call.
Namespace Cylaza.Mediware.CAS.Core
    Public Class OpConsultBLL
    End Class
End Namespace
