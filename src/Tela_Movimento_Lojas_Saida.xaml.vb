' Handlers for the account entry screen that hand their work to the controller. They send a
' transfer back to the screen it came from, load a grid item for editing along with its collection
' and check transfer data, and report a blocked card.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Classe_Movimento_Lojas_v2
Imports S9_Funcoes

Partial Public Class AccountEntryScreen

    Private Async Sub Verificar_Origem_Repasse(Ordem As Integer)
        ' The key picks which screen to open and the value is the record number passed to it; any
        ' other key opens nothing.
        Dim Origem As KeyValuePair(Of Classe_Financeiro_Contas_Lancamento_v2.Enum_Tela_Origem_Repasse, Integer) = Await Controlador.Verifica_Origem_Repasse(Ordem)
        Select Case Origem.Key
            Case Classe_Financeiro_Contas_Lancamento_v2.Enum_Tela_Origem_Repasse.Movimento
                Chamar_Tela_Movimento(Origem.Value)
            Case Classe_Financeiro_Contas_Lancamento_v2.Enum_Tela_Origem_Repasse.Financeiro
                Chamar_Tela_Financeiro(Origem.Value, True)
        End Select
    End Sub

    Private Async Sub Editar_Item_Lista()
        Dim Item As IFinanceiro_Contas = CType(DataGrid_Resultados.SelectedItem, IFinanceiro_Contas)
        ' The item goes to the controller first, then the collection and check transfer data load
        ' in order; _DChecker starts only after both awaits finish.
        Controlador.Edita_Item_Lista(Item)
        Await Controlador.Carregar_Informacoes_Cobranca()
        Await Controlador.Pesquisar_Dados_Repasse_Cheque()
        _DChecker.Start()
    End Sub

    Private Async Sub Carregar_Informacoes()
        Await Controlador.Carregar_Informacoes_Cobranca()
    End Sub

    Private Async Sub Exibir_Mensagem_Cartao_Bloqueado()
        Dim Mensagem As String = "Este cartão está bloqueado para esta filial."
        ' The message is set on the card search field as well as shown in the dialog.
        UC_Geral.Cartao_Busca.Mensagem_Erro = Mensagem
        Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, UC_Geral.Cartao_Busca, "", System.Windows.TextAlignment.Center, False, True, False)
    End Sub

End Class
