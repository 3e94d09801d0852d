' Declares a public class with no members; instances carry no data and do nothing.
Namespace Cylaza.Mediware.CAS.Core
    Public Class SettingsBLL
    End Class
End Namespace
