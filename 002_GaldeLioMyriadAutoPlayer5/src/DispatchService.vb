Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Threading

''' <summary>
''' Threadsafe dispatch calls
''' </summary>
Friend Module DispatchService
    ''' <summary>
    ''' Invoke as a wrapper for thread safety
    ''' </summary>
    Public Sub Invoke(action As Action)
        ' With no Application, such as during shutdown or in tests, the action runs on the calling
        ' thread.
        Dim dispatchObject = Application.Current?.Dispatcher

        If dispatchObject Is Nothing OrElse dispatchObject.CheckAccess() Then
            ' we are already on dispatcher thread or we have no dispatcher at all in non UI app
            ' so execute an action and don't bother with dispatcher
            action()
        Else
            ' dispatcher is from another thread so Invoke is required, but we can wait for it
            ' since we need to wait for action to complete before continuing in calling thread
            ' If returning before completion was needed InvokeAsync would be used instead
            dispatchObject.Invoke(action)
        End If
    End Sub

    ''' <summary>
    ''' Invoke as a wrapper for thread safety
    ''' </summary>
    Public Sub InvokeAsync(action As Action)
        ' Unlike Invoke, with no Application the action is dropped and never runs.
        If Application.Current IsNot Nothing Then
            Dim dispatchObject = Application.Current.Dispatcher

            If dispatchObject Is Nothing OrElse dispatchObject.CheckAccess() Then
                ' we are already on dispatcher thread or we have no dispatcher at all in non UI app
                ' so execute an action and don't bother with dispatcher
                action()
            Else
                ' Returns at once; the caller does not wait and does not see any exception the
                ' action throws.
                dispatchObject.InvokeAsync(action)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Invoke as a wrapper for thread safety
    ''' </summary>
    Public Async Function InvokeAsyncFn(action As Action) As Task
        ' With no Application the action is dropped and the returned task completes at once.
        If Application.Current IsNot Nothing Then
            Dim dispatchObject = Application.Current.Dispatcher

            If dispatchObject Is Nothing OrElse dispatchObject.CheckAccess() Then
                ' we are already on dispatcher thread or we have no dispatcher at all in non UI app
                ' so execute an action and don't bother with dispatcher
                action()
            Else
                ' dispatcher is from another thread, so wait for the action to complete
                ' before continuing in the calling code
                Await dispatchObject.InvokeAsync(action)
            End If
        End If
    End Function

End Module
