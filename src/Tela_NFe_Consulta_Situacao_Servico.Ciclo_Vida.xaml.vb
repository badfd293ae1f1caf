' On load it runs the base loading and builds the data, then sets the lock message for the status
' query before calling Arquivos_Parcial. Refreshing reconfigures the consult button from the
' permission, and unloading unlocks the record.
Partial Public Class Tela_NFe_Consulta_Situacao_Servico

#Region "Métodos da tela"
    Protected Overrides Async Sub Tela_Acoplavel_Loaded(sender As Object, e As RoutedEventArgs)
        MyBase.Tela_Acoplavel_Loaded(sender, e)

        Me.Criar_Dados()

        Mensagem_Travamento = "Consultando Situação da NFe, aguarde."
        Arquivos_Parcial()
    End Sub

    Private Sub Botoes()

        rApp.Configurar_Botao(rApp.TipoBotao.Habilitar_consultar, _PermissaoApp)

    End Sub

    Protected Overrides Sub AtualizarTela()

        Botoes()

    End Sub

    Protected Overrides Sub Tela_Acoplavel_Unloaded(sender As Object, e As RoutedEventArgs)
        MyBase.Tela_Acoplavel_Unloaded(sender, e)
        _Controle_Acesso.Desbloquear_Registro()
    End Sub

#End Region

End Class
