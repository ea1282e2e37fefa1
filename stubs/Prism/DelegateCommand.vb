' Stand-in for Prism's DelegateCommand (Prism is not served here): an ICommand over delegates.
Imports System.Windows.Input

Namespace Commands

  Partial Public Class DelegateCommand
    Implements ICommand

    Private ReadOnly _execute As Action
    Private ReadOnly _canExecute As Func(Of Boolean)

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    ''' <summary>
    ''' Prism throws ArgumentNullException on a null delegate here; this stub takes a null
    ''' canExecute as always executable.
    ''' </summary>
    Public Sub New(execute As Action, Optional canExecute As Func(Of Boolean) = Nothing)
      _execute = execute
      _canExecute = canExecute
    End Sub

    Public Function CanExecute() As Boolean
      Return _canExecute Is Nothing OrElse _canExecute()
    End Function

    Public Sub Execute()
      _execute()
    End Sub

    Public Sub RaiseCanExecuteChanged()
      RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub

    Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
      Return CanExecute()
    End Function

    Private Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
      Execute()
    End Sub

  End Class

  Partial Public Class DelegateCommand(Of T)
    Implements ICommand

    Private ReadOnly _execute As Action(Of T)
    Private ReadOnly _canExecute As Func(Of T, Boolean)

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    ''' <summary>
    ''' Prism also rejects a value-type T that is not Nullable; this stub does not.
    ''' </summary>
    Public Sub New(execute As Action(Of T), Optional canExecute As Func(Of T, Boolean) = Nothing)
      _execute = execute
      _canExecute = canExecute
    End Sub

    Public Function CanExecute(parameter As T) As Boolean
      Return _canExecute Is Nothing OrElse _canExecute(parameter)
    End Function

    Public Sub Execute(parameter As T)
      _execute(parameter)
    End Sub

    Public Sub RaiseCanExecuteChanged()
      RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub

    Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
      Return CanExecute(CType(parameter, T))
    End Function

    Private Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
      Execute(CType(parameter, T))
    End Sub

  End Class

End Namespace
