Imports System.Windows.Input

''' <summary>
''' A command a screen's button binds to (Command="{Binding ...}"): runs Acao; Pode_Executar (when given) tells
''' whether it may run now, and the button follows it as the screen's state changes.
''' </summary>
Public Class Comando
    Implements ICommand

    Private ReadOnly _Acao As Action
    Private ReadOnly _Pode_Executar As Func(Of Boolean)

    Public Sub New(Acao As Action, Optional Pode_Executar As Func(Of Boolean) = Nothing)
        _Acao = Acao
        _Pode_Executar = Pode_Executar
    End Sub

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    ''' <summary>Whether the command may run now (as its button shows it); a shortcut key checks it first.</summary>
    Public ReadOnly Property Pode_Executar As Boolean
        Get
            Return CanExecute(Nothing)
        End Get
    End Property

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return _Pode_Executar Is Nothing OrElse _Pode_Executar()
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        If CanExecute(parameter) Then _Acao()
    End Sub

End Class
