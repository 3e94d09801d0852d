' Declares an empty public class: there is nothing to set, read or call on it.
Namespace Cylaza.Mediware.CAS.Domain
    Public Class FeedBackFormDto
    End Class
End Namespace
