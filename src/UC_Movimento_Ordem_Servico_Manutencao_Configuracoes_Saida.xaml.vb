''' <summary>
''' User control whose lookup click on the operation field hands the search to the parent screen's
''' controller, passing the field's current text and the field itself.
''' </summary>
Public Class UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Saida

    ''' <summary>
    ''' Must be assigned before the lookup is clicked, because the handler reads its controller and
    ''' screens without checking for Nothing.
    ''' </summary>
    Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao_Configuracoes

    Private Sub Operacao_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Operacao_Busca.Clicou_Lupa
        Me.Tela_Pai.Controlador.Detalhe_Operacao_Saida.Selecionar(Me.Tela_Pai.Tela_Raiz_Configuracoes_OS, Me.Tela_Pai.Tela_Em_Si_Contagem_Configuracoes, "Operações de Saída - Busca", Me.Tela_Pai.B_Gravar_Configuracao, Nothing, Me.Operacao_Busca.Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, Nothing, Me.Operacao_Busca, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
End Class
