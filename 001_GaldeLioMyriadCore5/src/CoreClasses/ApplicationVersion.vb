' Plain holder for an assembly version and two version strings.
Namespace CoreClasses
    Public Class ApplicationVersion

        Public Property AssemblyVersion As Version
        Public Property FileVersion As String
        Public Property InformationVersion As String

    End Class
End Namespace
