' Declares a public class with no members, so it holds no state and has no behavior.
Namespace Cylaza.Mediware.CAS.Core
    Public Class EMRItemBLL
    End Class
End Namespace
