' Ties the screen's lifetime to its controller's persistence: activation reloads the controller
' from its serialization file and deactivation writes it back to that same path, so state survives
' switching away. Loading clears the filter-population flag, and unloading sets it back and then
' disposes the controller. The Serializar override hands off to the controller and turns any
' failure into a warning dialog.
Imports S9_Email
Imports S9_Classe_Dados.Util

Partial Public Class Tela_NFSe_Enviar_Varias

    Private Sub Tela_NFSe_Enviar_Varias_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Pode_Popular_Filtros = False
    End Sub

    Private Sub Tela_NFSe_Enviar_Varias_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Pode_Popular_Filtros = True

        Me.Controlador.Dispose()
    End Sub

#Region "Serialização"

    Private Sub Tela_NFSe_Enviar_Varias_Ativou(ByVal sender As Object, ByVal e As ActivationEventArgs) Handles Me.Ativou
        MyBase.Tela_Ativou(sender, e)

        Dim FilePath As String = Controlador.Arquivo_Serializacao

        ' Reads from the same path Desativou writes to, so state saved on deactivation comes back
        ' here.
        S9_Classes.Extensoes.Desserealizar_Controlador(Me.Controlador, FilePath)

        ' Set after deserializing, so any value restored from the file is overridden with False.
        Me.Controlador.Serializa_Rapido = False
    End Sub

    Private Sub Tela_NFSe_Enviar_Varias_Desativou(ByVal sender As Object, ByVal e As DeactivationEventArgs) Handles Me.Desativou
        MyBase.Tela_Desativou(sender, e)

        Dim FilePath As String = Controlador.Arquivo_Serializacao
        S9_Classes.Extensoes.Serializar_Objeto(Me.Controlador, FilePath)
    End Sub

    ''' <summary>
    ''' Caso será preciso serializar o Controlador
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Async Function Serializar() As Task
        Try
            Await Controlador.Serializar()
        Catch ex As Exception
            ' Clears the grey wait overlay and its message first, so the screen does not stay in a
            ' busy state behind the dialog.
            _UC_Enviar_NFSe.Controlador.Mostrar_Espera_Cinza = False
            _UC_Enviar_NFSe.Controlador.Mensagem = ""
            ' Shows only ex.Message and does not rethrow, so callers awaiting Serializar see it
            ' complete normally.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, _UC_Enviar_NFSe.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, _UC_Enviar_NFSe.B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Function

#End Region

#Region "Botões da Tela"

#End Region

#Region "TX"

#End Region

End Class
