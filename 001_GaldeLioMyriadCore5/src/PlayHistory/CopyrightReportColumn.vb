Namespace PlayHistory

    ''' <summary>
    ''' Plain data with no change notification. Edits to a column are not reported.
    ''' </summary>
    Public Class CopyrightReportColumn
        Public Property Key As String
        Public Property Title As String
        Public Property Position As Integer
        Public Property Width As Integer

        Public Property FieldSource As String
        Public Property FieldName As String
        Public Property FieldFormat As String

        Public Sub New()
        End Sub
    End Class

End Namespace
