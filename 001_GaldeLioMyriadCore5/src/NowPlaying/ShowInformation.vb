' Holds a show's reference, title, presenter login name and presenter display name, and raises
' PropertyChanged when any of them changes so that bound views can refresh. Each setter stores the
' new value and notifies only when the old field was null or differs from the new string under
' String.Equals. The four-argument constructor assigns through the setters, so it raises one
' notification per property. At that point no handler can be attached yet, so those events reach
' nobody.
Imports System.ComponentModel

Namespace NowPlaying

    Public Class ShowInformation
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raises PropertyChanged with the given property name. It can be called from subclasses
        ''' and from the same assembly. With no subscribers, raising the event does nothing.
        ''' </summary>
        Protected Friend Sub NotifyPropertyChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

#Region "Public Properties"

        Private _Reference As String
        Property Reference As String
            Get
                Return _Reference
            End Get
            Set(value As String)
                ' A null field always counts as a change, so assigning Nothing to an already-null
                ' property still notifies. A non-null field compares case-sensitively with Equals,
                ' and since Equals with Nothing is false, clearing a set value also notifies.
                If _Reference Is Nothing OrElse Not _Reference.Equals(value) Then
                    _Reference = value
                    NotifyPropertyChanged("Reference")
                End If
            End Set
        End Property

        Private _Title As String
        Property Title As String
            Get
                Return _Title
            End Get
            Set(value As String)
                If _Title Is Nothing OrElse Not _Title.Equals(value) Then
                    _Title = value
                    NotifyPropertyChanged("Title")
                End If
            End Set
        End Property

        Private _PresenterLoginName As String
        Property PresenterLoginName As String
            Get
                Return _PresenterLoginName
            End Get
            Set(value As String)
                If _PresenterLoginName Is Nothing OrElse Not _PresenterLoginName.Equals(value) Then
                    _PresenterLoginName = value
                    NotifyPropertyChanged("PresenterLoginName")
                End If
            End Set
        End Property

        Private _PresenterName As String
        Property PresenterName As String
            Get
                Return _PresenterName
            End Get
            Set(value As String)
                If _PresenterName Is Nothing OrElse Not _PresenterName.Equals(value) Then
                    _PresenterName = value
                    NotifyPropertyChanged("PresenterName")
                End If
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(reference As String, title As String, presenterLoginName As String, presenterName As String)
            Me.Reference = reference
            Me.Title = title
            Me.PresenterLoginName = presenterLoginName
            Me.PresenterName = presenterName
        End Sub

#End Region

    End Class

End Namespace
