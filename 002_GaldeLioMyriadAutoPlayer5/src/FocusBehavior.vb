Imports System.Windows
Imports System.Windows.Controls

Public NotInheritable Class FocusBehavior
    ''' <summary>
    ''' The FocusFirst attached property get and set functions.
    ''' </summary>
    Public Shared ReadOnly FocusFirstProperty As DependencyProperty = DependencyProperty.RegisterAttached("FocusFirst", GetType(Boolean), GetType(FocusBehavior), New PropertyMetadata(False, AddressOf OnFocusFirstPropertyChanged))

    ''' <summary>
    ''' Only the shared attached-property members are used, so no instances are made.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Shared Function GetFocusFirst(control As Control) As Boolean
        Return CBool(control.GetValue(FocusFirstProperty))
    End Function

    Public Shared Sub SetFocusFirst(control As Control, ByVal value As Boolean)
        control.SetValue(FocusFirstProperty, value)
    End Sub

    Private Shared Sub OnFocusFirstPropertyChanged(obj As DependencyObject, args As DependencyPropertyChangedEventArgs)
        Dim control = TryCast(obj, Control)
        ' This is an optimization to only add a handler if we need to.
        If control IsNot Nothing AndAlso TypeOf args.NewValue Is Boolean AndAlso CBool(args.NewValue) = True Then
            ' Loaded can fire more than once, for example when a tab is shown again, so focus is
            ' moved to the first control each time.
            AddHandler control.Loaded, Sub()
                                           Try
                                               ' we do this 2nd chance because somethings we need at least the data template applied in order for the focusable field to make sense.
                                               control.Dispatcher.Invoke(Sub()
                                                                             control.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.First))
                                                                         End Sub, System.Windows.Threading.DispatcherPriority.ContextIdle)
                                           Catch ex As Exception
                                           End Try
                                       End Sub
        End If
    End Sub
End Class
