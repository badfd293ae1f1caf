Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class Tela_Movimento_Saida_Fiscal

    ''' <summary>Once the screen shows, the fields the fiscal sale does not use are hidden.</summary>
    Private Sub Tela_Movimento_Saida_Fiscal_Loaded(sender As Object, e As RoutedEventArgs)
        Esconde_Campos_Fiscal()
    End Sub

    ''' <summary>The search's "Alterar DAV-OS": the chosen pre-sale, DAV or DAV-OS opens on the screen.</summary>
    Private Sub Conclui_Importar_Pre_Venda_Fiscal(Item_Selecionado As View_Movimento_Pesquisa)
        If Item_Selecionado Is Nothing Then Exit Sub
        Me.Selecionar(Item_Selecionado.Ordem)
    End Sub

    ''' <summary>
    ''' The search's "Cancelar PV": the chosen pre-sale is read with its payments, and the fiscal sale operation its
    ''' operation names must exist.
    ''' </summary>
    Private Sub Cancelar_PV_Fiscal(Item_Selecionado As View_Movimento_Pesquisa)
        If Item_Selecionado Is Nothing Then Exit Sub
        Try
            Dim Controlador_Cancelar As New Classe_Movimento_Saida_Tela_Saida_Fiscal_Cancelar_PV
            Controlador_Cancelar.Acha1(Item_Selecionado.Ordem, False, False)
            Controlador_Cancelar.Controlador_Formas_Recebimento_Pagamento.Acha1(Controlador_Cancelar.Linha.Ordem)
            Dim Ordem_Operacao_Fiscal As Integer = Controlador_Cancelar.Controlador_Operacoes.Linha.Ordem_Operacao_Fiscal
            If Not (New Classe_Operacoes).Acha1(Function(F) F.Ordem = Ordem_Operacao_Fiscal) Then
                Throw New Exception("Operação de venda configurada não foi encontrada.")
            End If
        Catch ex As Exception
            Dialogo_Modal.Mostrar("Atenção", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The pre-sale or DAV on the screen takes the fiscal sale operation its operation names; items the new operation
    ''' refuses are listed and the operation stays.
    ''' </summary>
    Private Sub Inicia_Importar_Operacao()
        Dim Ordem_Operacao_Fiscal As Integer = Controlador_Movimento.Controlador_Operacoes.Linha.Ordem_Operacao_Fiscal
        Dim Controlador_Operacao As New Classe_Operacoes
        If Not Controlador_Operacao.Acha1(Function(F) F.Ordem = Ordem_Operacao_Fiscal) Then
            Throw New Exception("Operação de venda configurada não foi encontrada.")
        End If
        Try
            Controlador_Movimento.Troca_Operacao(Controlador_Operacao.Linha)
        Catch ex As S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou
            Me.Exibir_Dialogo_Operacao(Me.Button_Troca_Operacao, ex.Lista_Erros, Nothing)
        End Try
    End Sub

End Class
