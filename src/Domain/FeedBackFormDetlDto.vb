' Defines a public class with no members, so its instances hold no values.
Namespace Cylaza.Mediware.CAS.Domain
    Public Class FeedBackFormDetlDto
    End Class
End Namespace
