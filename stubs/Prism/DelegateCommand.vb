' Stand-in for Prism.Commands (package Prism.Core, not served here): commands that run a delegate.
Imports System.Windows.Input

Namespace Prism.Commands

    Public MustInherit Class DelegateCommandBase
        Implements ICommand

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

        Protected MustOverride Sub Execute(parameter As Object) Implements ICommand.Execute

        Protected Overridable Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

    End Class

    Public Class DelegateCommand
        Inherits DelegateCommandBase

        Private ReadOnly mExecute As Action

        ''' <summary>
        ''' A null executeMethod is stored without a check in this stub, unlike Prism, whose
        ''' constructor throws ArgumentNullException straight away.
        ''' </summary>
        Public Sub New(executeMethod As Action)
            mExecute = executeMethod
        End Sub

        Public Overloads Sub Execute()
            mExecute()
        End Sub

        Public Overloads Function CanExecute() As Boolean
            Return CanExecute(Nothing)
        End Function

        Protected Overrides Sub Execute(parameter As Object)
            Execute()
        End Sub

    End Class

    Public Class DelegateCommand(Of T)
        Inherits DelegateCommandBase

        Private ReadOnly mExecute As Action(Of T)

        Public Sub New(executeMethod As Action(Of T))
            mExecute = executeMethod
        End Sub

        Public Overloads Sub Execute(parameter As T)
            mExecute(parameter)
        End Sub

        Protected Overrides Sub Execute(parameter As Object)
            Execute(CType(parameter, T))
        End Sub

    End Class

End Namespace
