' Stand-in for Xceed.Wpf.Toolkit.Licenser (package Extended.Wpf.Toolkit, not served here): it only
' holds the key that the toolkit's controls would check.
Public NotInheritable Class Licenser
    Public Shared Property LicenseKey As String
End Class
