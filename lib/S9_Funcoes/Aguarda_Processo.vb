Imports System.Windows

''' <summary>
''' Runs a long job of a screen on another thread behind a wait overlay over the screen (Tela_Raiz, Tela_Em_Si
''' disabled): InvokeAsync runs the job, then takes the overlay away and runs what comes after on the screen's thread
''' (or shows the job's error). Informar changes the overlay's message from the job.
''' </summary>
Public Class Aguarda_Processo

    Private ReadOnly _Tela_Raiz As UIElement
    Private ReadOnly _Tela_Em_Si As UIElement
    Private _Espera As Espera_Circular

    Public Sub New(Tela_Raiz As UIElement, Optional Tela_Em_Si As UIElement = Nothing)
        _Tela_Raiz = Tela_Raiz
        _Tela_Em_Si = Tela_Em_Si
    End Sub

    ''' <summary>
    ''' Runs Trabalho on another thread behind the overlay (with Mensagem), then Concluido; a failure goes to Falhou
    ''' (none: a dialog shows it).
    ''' </summary>
    Public Async Sub InvokeAsync(Trabalho As Action, Optional Concluido As Action = Nothing, Optional Falhou As Action(Of Exception) = Nothing,
                                Optional Mensagem As String = Nothing)
        _Espera = Espera_Circular.Mostrar(_Tela_Raiz, True, If(Mensagem, "Aguarde..."))
        Dim Erro As Exception = Nothing
        Try
            Await Task.Run(Trabalho)
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Espera = _Espera
        _Espera = Nothing
        If Espera IsNot Nothing Then Espera.Ocultar(200)
        If Erro Is Nothing Then
            If Concluido IsNot Nothing Then Concluido()
        ElseIf Falhou IsNot Nothing Then
            Falhou(Erro)
        Else
            Dialogo.Exibir(_Tela_Raiz, _Tela_Em_Si, "Atenção", Erro.Message)
        End If
    End Sub

    ''' <summary>Shows Texto on the overlay of the job running (from any thread).</summary>
    Public Sub Informar(Texto As String)
        Dim Espera = _Espera
        If Espera Is Nothing Then Exit Sub
        Espera.Dispatcher.BeginInvoke(Sub() Espera.Mensagem.Text = If(Texto, ""))
    End Sub

End Class
