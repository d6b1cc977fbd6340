' Holds a range number and a title, and raises PropertyChanged when either changes so that bound
' views stay current.
Imports System.ComponentModel

Namespace Splits

    Public Class SplitGroupRange
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Raises PropertyChanged with the given name, which has no effect when no handler is
        ''' attached.
        ''' </summary>
        Protected Friend Sub NotifyPropertyChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        Private _RangeNumber As Integer
        Property RangeNumber As Integer
            Get
                Return _RangeNumber
            End Get
            Set(value As Integer)
                ' Integers compare by value, so reassigning the current number, including the
                ' initial zero, raises no event.
                If Not _RangeNumber.Equals(value) Then
                    _RangeNumber = value
                    NotifyPropertyChanged("RangeNumber")
                End If
            End Set
        End Property

        Private _RangeTitle As String
        Property RangeTitle As String
            Get
                Return _RangeTitle
            End Get
            Set(value As String)
                ' The title starts null, so the first assignment always notifies, as does
                ' assigning Nothing later. Otherwise only a case-sensitive difference counts as a
                ' change.
                If _RangeTitle Is Nothing OrElse Not _RangeTitle.Equals(value) Then
                    _RangeTitle = value
                    NotifyPropertyChanged("RangeTitle")
                End If
            End Set
        End Property

        Public Sub New()
        End Sub

    End Class

End Namespace
