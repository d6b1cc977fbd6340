Imports System.ComponentModel

Namespace PlayHistory

    Public Class CopyrightReportFormat
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raises PropertyChanged for the named property. It is callable from subclasses and the
        ''' same assembly, and has no effect when nothing is subscribed.
        ''' </summary>
        Protected Friend Sub NotifyPropertyChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        Private _Filename As String
        Property Filename As String
            Get
                Return _Filename
            End Get
            Set(value As String)
                If _Filename Is Nothing OrElse Not _Filename.Equals(value) Then
                    _Filename = value
                    NotifyPropertyChanged("Filename")
                End If
            End Set
        End Property

        Private _VersionString As String
        Property VersionString As String
            Get
                Return _VersionString
            End Get
            Set(value As String)
                If _VersionString Is Nothing OrElse Not _VersionString.Equals(value) Then
                    _VersionString = value
                    NotifyPropertyChanged("VersionString")
                End If
            End Set
        End Property

        Private _Name As String
        Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                If _Name Is Nothing OrElse Not _Name.Equals(value) Then
                    _Name = value
                    NotifyPropertyChanged("Name")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Because this field starts non-null, assigning another comma raises nothing. Assigning
        ''' Nothing does notify, since Equals with a null argument is false.
        ''' </summary>
        Private _CsvExportSeparator As String = ","
        Property CsvExportSeparator As String
            Get
                Return _CsvExportSeparator
            End Get
            Set(value As String)
                If _CsvExportSeparator Is Nothing OrElse Not _CsvExportSeparator.Equals(value) Then
                    _CsvExportSeparator = value
                    NotifyPropertyChanged("CsvExportSeparator")
                End If
            End Set
        End Property

        Private _CollateResults As Boolean
        Property CollateResults As Boolean
            Get
                Return _CollateResults
            End Get
            Set(value As Boolean)
                ' Booleans compare by value and are never null, so only a real change from False
                ' to True, or back, notifies.
                If Not _CollateResults.Equals(value) Then
                    _CollateResults = value
                    NotifyPropertyChanged("CollateResults")
                End If
            End Set
        End Property

        Private _IncludePreview As Boolean
        Property IncludePreview As Boolean
            Get
                Return _IncludePreview
            End Get
            Set(value As Boolean)
                If Not _IncludePreview.Equals(value) Then
                    _IncludePreview = value
                    NotifyPropertyChanged("IncludePreview")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty list, so Columns is not null unless Nothing is assigned to it.
        ''' </summary>
        Private _Columns As New List(Of CopyrightReportColumn)
        Property Columns As List(Of CopyrightReportColumn)
            Get
                Return _Columns
            End Get
            Set(value As List(Of CopyrightReportColumn))
                ' List Equals compares references, so assigning a different list with identical
                ' contents still notifies. Adding or removing items through the getter raises no
                ' event at all.
                If _Columns Is Nothing OrElse Not _Columns.Equals(value) Then
                    _Columns = value
                    NotifyPropertyChanged("Columns")
                End If
            End Set
        End Property

        Public Sub New()
        End Sub

    End Class

End Namespace
