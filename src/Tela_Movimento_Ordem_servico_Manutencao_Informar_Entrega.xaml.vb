' Collects delivery details for a service order in a child view that reaches its data through
' Tela_Pai.Controlador. On load it focuses the date or recipient field and, the first time only,
' fills the line's delivery date from MSSQL_GetDate. The employee lookup, confirm and cancel all
' work on the same controller line and employee detail. Confirm validates, saves the line, runs
' the billing release update, then asks the parent to remove this view. Cancel clears the three
' delivery values and removes the view without saving. F2 and Escape map to confirm and cancel,
' and blank required fields are reported in a dialog and marked on the matching input.
Imports System.Data.Linq.SqlClient
Imports S9_Classes.Classe_Entrada_Tela_Ordem_Servico
Imports S9_Classe_Dados
Imports S9_Classes.Classe_Saida_Tela_Ordem_Servico


Public Class Tela_Movimento_Ordem_Servico_Manutencao_Informar_Entrega

    ''' <summary>
    ''' Must be set before the view is loaded or clicked, since every handler here dereferences it.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao

#Region " Busca "

    Private Sub Funcionario_Entrega_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Funcionario_Entrega_Busca.Clicou_Lupa
        ' DirectCast throws InvalidCastException if the parent's controller is not a
        ' Classe_Saida_Tela_Ordem_Servico.
        Dim Tel = DirectCast(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico)
        ' The search starts from whatever is already typed in the lookup field, and that field is
        ' also passed in. The meaning of the other positional arguments is defined by Selecionar.
        Tel.Controlador_Movimento_Ordem_Servico.Detalhe_Funcionario_Entrega.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                        Tela_Pai.Tela_Em_Si,
                                                                                        "Funcionários - Busca",
                                                                                        Tela_Pai.B_Gravar,
                                                                                        Nothing,
                                                                                        Funcionario_Entrega_Busca.Text,
                                                                                        Nothing,
                                                                                        Nothing,
                                                                                        {"Codigo", "Apelido", "Ordem"},
                                                                                        "Apelido",
                                                                                        {"Código", "Apelido"},
                                                                                        Nothing,
                                                                                        Nothing,
                                                                                        Funcionario_Entrega_Busca,
                                                                                        False,
                                                                                        False,
                                                                                        S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                                                        Nothing,
                                                                                        0,
                                                                                        True,
                                                                                        True,
                                                                                        True,
                                                                                        "")
    End Sub

#End Region

#Region " Teclas_Atalho "

    ''' <summary>
    ''' Handled is set first and only reset for keys not listed. F5 and F11 therefore stay marked
    ''' handled but do nothing, which stops them from reaching other handlers.
    ''' </summary>
    Private Sub Tela_Movimento_Ordem_Servico_Manutencao_Informar_Entrega_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Seta como se já tivesse sido tratada, só assim para não ter repetição e duplo evento do comando.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                B_Confirmar_Entrega_Click()
            Case Key.Escape
                B_Cancelar_Entrega_Click()
            Case Key.F5
            Case Key.F11
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region " Load "

    Private Sub Tela_Movimento_Ordem_Servico_Manutencao_Informar_Entrega_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Focus is chosen on every Loaded event, so a disabled date field sends the cursor
        ' straight to the recipient field.
        If Data_Entrega.IsEnabled Then
            Data_Entrega.Focus()
        Else
            Entregue_Para.Focus()
        End If

        ' In VB a Static local keeps its value per instance across calls. The date is therefore
        ' stamped only on this view's first Loaded event, even if the view is removed and added
        ' again.
        Static Executou As Boolean = False

        ' Se já executou sai fora, para não executar todo vez.
        If Executou Then Exit Sub
        Executou = True

        ' Prefills Entregue_Data so the user starts from that date. Cancel resets it to Nothing.
        DirectCast(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Entregue_Data = DirectCast(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.MSSQL_GetDate

    End Sub

#End Region

#Region " Confirmar/Cancelar "

    ''' <summary>
    ''' Undoes what load and the lookup put on the shared line (date Nothing, recipient "", employee
    ''' key 0), so no partial delivery data stays behind when the user leaves.
    ''' </summary>
    Private Sub B_Cancelar_Entrega_Click() Handles B_Cancelar_Entrega.Click

        DirectCast(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Entregue_Data = Nothing
        DirectCast(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Linha.Entregue_Para = ""
        DirectCast(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Detalhe_Funcionario_Entrega.Valor_Chave = 0

        Tela_Pai.Remove_Tela_Informar_Entrega_OS()

    End Sub

    ''' <summary>
    ''' Order matters: validation throws before Gravar_Linha, so nothing is saved with blank
    ''' required fields. The billing release runs only after a successful save, and the view is
    ''' removed only if both succeed. Any exception leaves the view open.
    ''' </summary>
    Private Sub B_Confirmar_Entrega_Click() Handles B_Confirmar_Entrega.Click

        ' Focus target after the error dialog. It stays on the confirm button unless a known blank
        ' field replaces it.
        Dim Controle_Focar As System.Windows.Controls.Control = B_Confirmar_Entrega
        ' An empty message marks success; any caught exception fills it.
        Dim Mensagem_Erro = ""

        Try

            ' Valida se todos os campos obrigatórios estão preenchidos.
            Tela_Pai.Controlador.Validar_Dados_Entrega()

            ' Grava.
            DirectCast(Tela_Pai.Controlador, S9_Classes.Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Gravar_Linha(Tela_Pai.Controlador.Linha.Ordem)

            ' ========================================================================================================
            ' 2019-09-26
            ' Liberado o faturamento do lote atrelado à data de entrega da ordem de serviço
            Tela_Pai.Controlador.Controlador_Movimento_Ordem_Servico.MSSQL_Atualizar_Ordens_Liberar_Faturar()
            ' ========================================================================================================

            Tela_Pai.Remove_Tela_Informar_Entrega_OS()

        Catch exC As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            Mensagem_Erro = exC.Message

            ' The field name in the exception picks both the focus target and the input that shows
            ' the error. For example, a blank "Entregue Por" marks and focuses the employee
            ' lookup. Unrecognised names keep focus on the button.
            Select Case exC.Nome_Campo
                Case "Data Entrega"
                    Controle_Focar = Data_Entrega
                    Data_Entrega.Mensagem_Erro = Mensagem_Erro

                Case "Entregue Para"
                    Controle_Focar = Entregue_Para
                    Entregue_Para.Mensagem_Erro = Mensagem_Erro

                Case "Entregue Por"
                    Controle_Focar = Funcionario_Entrega_Busca
                    Funcionario_Entrega_Busca.Mensagem_Erro = Mensagem_Erro
            End Select

        Catch ex As Exception

            ' Other failures, including errors from the save or the billing update, only show
            ' their message in the dialog, and no field is marked.
            Mensagem_Erro = ex.Message

        End Try

        If Mensagem_Erro <> "" Then

            ' Controle_Focar is handed to the dialog so focus lands on the offending field, or on
            ' the confirm button.
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Informar_Entrega, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Focar, Nothing, "", TextAlignment.Center, False, True, False)

        End If

    End Sub

#End Region

End Class
