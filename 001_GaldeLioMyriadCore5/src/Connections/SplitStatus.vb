' Holds a split count for data binding. It raises PropertyChanged with the name NumberSplits only
' when a new value differs from the stored one, so assigning the same number twice notifies once.
Imports System.ComponentModel

Namespace Connections
    Public Class SplitStatus
        Implements INotifyPropertyChanged

        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected Friend, so subclasses and code in the same assembly can raise the event for
        ''' any property name.
        ''' </summary>
        Protected Friend Sub NotifyPropertyChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        Private _NumberSplits As Integer

        Public Property NumberSplits As Integer
            Get
                Return _NumberSplits
            End Get
            Set(value As Integer)
                If Not _NumberSplits.Equals(value) Then
                    _NumberSplits = value
                    NotifyPropertyChanged(NameOf(NumberSplits))
                End If
            End Set
        End Property

    End Class
End Namespace
