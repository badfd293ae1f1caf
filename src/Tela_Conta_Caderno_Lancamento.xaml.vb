' Code-behind for a dockable WPF screen that creates, edits and deletes account-book entries. Its
' fields are bound to a Classe_Financeiro_Conta_Caderno_v2 controller, which holds the current
' Linha, the result list and the lookup details. Lookups for branch, client, two sellers, product
' and source movement write the chosen values into the controller's Detalhe_* objects, and each
' lookup hands focus on to the next field: Filial to Vendedor, Vendedor to Cliente, Cliente to
' Vendedor2, Vendedor2 to Produto, and Produto to Produto_Nome. A DirtyChecker watches the content
' grid, enables B_Gravar only while edits are pending, and is consulted before a new entry,
' another grid row or closing would discard those edits. Saving and deleting each pass a
' permission check and write log entries, and a first save also opens a receipt screen. A second
' constructor prefills a new entry once the controller's first search completes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports S9_Funcoes.Seguranca
Imports JaltaRioControls

''' <summary>
''' Every dialog and child screen below is opened with Tela_Raiz and Tela_Em_Si as its host pair,
''' and is given a control of this screen that receives focus when it closes.
''' </summary>
Public Class Tela_Conta_Caderno_Lancamento
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Identifies this screen both to the help file opened by F1 and to Grava_Log, so help and log
    ''' entries name the same origin.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.FIN_C_Contas_Lancamento
        End Get
    End Property

#Region " VARIAVEIS PRIVADAS "

    ''' <summary>
    ''' Filter panel for searching entries. The constructor creates it with this screen as owner and
    ''' binds it to the controller's Filtro. B_Buscar and F11 display it.
    ''' </summary>
    Private ReadOnly _Tela_Busca As Tela_Conta_Caderno_Lancamento_Buscas

#End Region

#Region " PROPRIEDADES DE INSTANCIA PRIVADAS "

    ''' <summary>
    ''' Tracks edits inside Grid_Conteudo. Its DirtyChanged event drives B_Gravar.IsEnabled, and its
    ''' Confirma_Cancelar_Alteracoes call guards every action that would discard the current entry.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' Holds the entry being edited (Linha), the results list, the lookup details and the receipt
    ''' controller. It is also the DataContext of the whole screen.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Financeiro_Conta_Caderno_v2
    ''' <summary>
    ''' The lookup screens are created on the first magnifier click and then kept. Their filter
    ''' settings and chosen template therefore persist for the life of this screen.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Produto As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    Private WithEvents _Pesquisa_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Pesquisa_Vendedor2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' When it returns a row, its Terminou_Pesquisa handler feeds the row's code through
    ''' Buscar_Produto.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_ProdServ_Avancada

    ''' <summary>
    ''' One-shot flag. While it is True, the next Produto_Busca LostFocus is skipped and the flag is
    ''' reset. This stops focus moving to the grade picker or a dialog from re-running the product
    ''' lookup.
    ''' </summary>
    Private _Desabilitar_Lost_Focus As Boolean
    ''' <summary>
    ''' Reentrancy guard for Buscar_Produto. A call that arrives while a lookup is running returns
    ''' at once.
    ''' </summary>
    Private _Buscando_Prod_Serv As Boolean
    ''' <summary>
    ''' Set to False at the start of each product lookup, and to True only when that lookup stops at
    ''' an incomplete grade code.
    ''' </summary>
    Private _Controle_Produto_Grade As Boolean
    ''' <summary>
    ''' Result of the most recent Encontra_Produto call. Each lookup replaces it.
    ''' </summary>
    Private Prod_Serv As New Funcoes_Util_Dados.Retorno_Encontra_Produto

    Public ReadOnly Property Controlador As Classe_Financeiro_Conta_Caderno_v2
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region " DATA GRID RESULTADOS "

    ''' <summary>
    ''' Tells the grid's button columns apart by header text. If the "Seq." or "Recebimento" header
    ''' text changes in the XAML, that branch stops matching and the button does nothing.
    ''' </summary>
    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado_1(Sender As Object, e As Botao_Clicado_EventArgs)
        If DirectCast(e.Coluna, DataGridColumn).Header = "Seq." Then
            If TypeOf e.Item Is View_Financeiro_Contas_Busca_Conta_Caderno Then
                Dim Lancamento As View_Financeiro_Contas_Busca_Conta_Caderno = e.Item
                ' A zero sequence means the entry has no source movement. The user only gets a
                ' notice, and focus returns to B_Buscar.
                If Lancamento.Sequencia_Movimento_Conta_Caderno = 0 Then
                    S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Esse lançamento não foi originado da tela de Saídas. Portanto não tem Sequência.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_2Linhas, Nothing, Me.B_Buscar)
                Else
                    Dim Mov As Integer = Lancamento.Ordem_Movimento
                    ' If the view lacks the movement Ordem but carries a Codigo_Sequencia, the
                    ' Ordem is looked up by sequence within the entry's branch. Example:
                    ' Ordem_Movimento 0, Codigo_Sequencia 57 and Ordem_Filial 2 query Movimento
                    ' for Sequencia 57 and Ordem_Filial 2. FirstOrDefault yields 0 when no row
                    ' matches, and the link screen is still opened with that 0.
                    If Mov = 0 AndAlso Lancamento.Codigo_Sequencia > 0 Then
                        ' The context is disposed as soon as the single query finishes.
                        Using Cnx = S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
                            Mov = (From M In Cnx.Set(Of Movimento)
                                   Where M.Sequencia = CType(Lancamento.Codigo_Sequencia, Long) AndAlso
                                         M.Ordem_Filial = Lancamento.Ordem_Filial
                                   Select M.Ordem).FirstOrDefault()
                        End Using
                    End If
                    ' Shows the movement link screen. The callback moves focus into it once it is
                    ' displayed, and its Fechou_Tela handler returns focus to B_Buscar.
                    Dim Tela_Mov = New Tela_Link_Movimento(Mov, True)
                    S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Mov, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True,
                                                            Sub() Tela_Mov.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)), Nothing, True, Nothing)
                    AddHandler Tela_Mov.Fechou_Tela, Sub() Me.B_Buscar.Focus()
                End If
            End If
        ElseIf DirectCast(e.Coluna, DataGridColumn).Header = "Recebimento" Then
            If TypeOf e.Item Is View_Financeiro_Contas_Busca_Conta_Caderno Then
                Dim Lancamento As View_Financeiro_Contas_Busca_Conta_Caderno = e.Item
                ' Ordem 0 means the entry was never saved, so there is no receipt record to open.
                If Lancamento.Ordem = 0 Then
                    S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Esta não foi gravada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_2Linhas, Nothing, Me.B_Buscar)
                Else
                    ' Opens the receipt link for the entry's Ordem, with the same focus hand-off
                    ' as the movement link.
                    Dim Tela_Rec = New Tela_Link_Conta_Caderno(Lancamento.Ordem, True)
                    S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Rec, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True,
                                                Sub() Tela_Rec.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)), Nothing, True, Nothing)
                    AddHandler Tela_Rec.Fechou_Tela, Sub() Me.B_Buscar.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only displays the filter panel _Tela_Busca. No query runs here.
    ''' </summary>
    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Busca, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Starts a blank entry only when there are no unsaved edits or the user agrees to drop them.
    ''' F5 also runs this handler.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Me.Controlador.Nova_Linha()
            ' Clears the selection so that no result row appears tied to the blank entry.
            Me.DataGrid_Resultados.SelectedItems.Clear()
            S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
            Me.Filial_Busca.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Cancels closing, whether from Escape or the close button, when the user refuses to discard
    ''' unsaved edits.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub

    ''' <summary>
    ''' The save button is enabled exactly while edits are pending. F2 checks IsEnabled, so the
    ''' shortcut is blocked as well when nothing has changed.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Any error the controller reports is shown in a dialog, and focus returns to B_Buscar
    ''' afterwards.
    ''' </summary>
    Private Sub _Controlador_Ocorreu_Erro(Ex As Exception) Handles _Controlador.Ocorreu_Erro
        S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", Ex.Message, Me.B_Buscar)
    End Sub

    ''' <summary>
    ''' Marks the completed search as handled on the UI thread. Dispatcher.Invoke waits for the
    ''' lambda to finish, so Handled is already True when control returns to the controller.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        Dispatcher.Invoke(
        Sub()
            e.Handled = True
        End Sub)
    End Sub

    ''' <summary>
    ''' When the sort changes on a template column, swaps in a cell template that emphasises the
    ''' sorted member. Example: sorting "Cliente" by Codigo_Cliente selects the code-highlight
    ''' template, and any other sort path on that column selects the name template. Products and
    ''' branches follow the same pattern. FindResource throws if a template key is missing.
    ''' </summary>
    Private Sub DataGrid_Resultados_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Resultados.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template As JaltaRioDataGridColuna_Template = e.Coluna
            If Coluna_Template.Header = "Cliente" Then
                If e.SortMemberPath = "Codigo_Cliente" Then
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Nome")
                End If
            ElseIf Coluna_Template.Header = "Produto / Serviço" Then
                If e.SortMemberPath = "Prod_Serv_Codigo" Then
                    Coluna_Template.CellTemplate = Me.FindResource("Template_ProdServ_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = Me.FindResource("Template_ProdServ_Destaque_Nome")
                End If
            ElseIf Coluna_Template.Header = "Filial Saída" Then
                If e.SortMemberPath = "Codigo_Filial_Movimento_Gerado" Then
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Filial_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = Me.FindResource("Template_Filial_Destaque_Nome")
                End If

            End If
        End If
    End Sub

    Private Sub DataGrid_Resultados_PreviewSelecionChanged(sender As Object, e As PreviewSelectionChangedEventArgs) Handles DataGrid_Resultados.PreviewSelecionChanged
        ' Asks before any selection replaces pending changes, including an unsaved new entry.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "As alterações não foram gravadas. Deseja carregar outro lançamento mesmo assim?", False) Then
            e.Cancelar = True
        End If
    End Sub

#End Region

#Region " GERAL "

    ''' <summary>
    ''' Loaded can fire again whenever the element re-enters a visual tree. The Static flag, which
    ''' is per instance in a VB instance method, limits this setup to the first time.
    ''' </summary>
    Private Sub Tela_Conta_Caderno_Lancamento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static inicializado As Boolean = False
        If inicializado Then Exit Sub
        inicializado = True

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))
        ' Start is called only after Nova_Linha has filled the bindings, so tracking begins from
        ' the blank entry.
        Me.Controlador.Nova_Linha()
        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' Any resize unchecks ToggleButton_Busca.
    ''' </summary>
    Private Sub Tela_Lancamento_Conta_Caderno_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        Me.ToggleButton_Busca.IsChecked = False
    End Sub

    Private Sub Sequencia_Movimento_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Sequencia_Movimento.Clicou_Lupa
        ' Opens the movement lookup with the typed text as the search, showing the Sequencia and
        ' Tipo_Operacao columns ordered by Sequencia. Focus moves to B_Gravar afterwards.
        Me.Controlador.Detalhe_Movimento.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Movimento - Busca", Me.B_Gravar, Nothing, Me.Sequencia_Movimento.Text, Nothing, Nothing,
                               {"Sequencia", "Tipo_Operacao"}, "Sequencia", {"Sequência", "Operação"}, Nothing, New Thickness(), Me.Sequencia_Movimento, False, False,
                               S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Sequencia_Movimento_LostFocus(sender As Object, e As RoutedEventArgs) Handles Sequencia_Movimento.LostFocus
        ' An empty field is not checked.
        If String.IsNullOrEmpty(Me.Sequencia_Movimento.Text) Then Exit Sub

        ' Pushes the typed text to the controller now, so that Valor_Salvar already reflects it
        ' when the check below reads it. Nothing or 0 marks the field with the not-found message.
        Me.Sequencia_Movimento.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        If Me.Controlador.Detalhe_Movimento.Valor_Salvar Is Nothing OrElse Me.Controlador.Detalhe_Movimento.Valor_Salvar = 0 Then
            Me.Sequencia_Movimento.Mensagem_Erro = "A saída com esta sequência não foi localizada."
        End If


    End Sub

    Private Sub Sequencia_Movimento_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Sequencia_Movimento.PreviewTextInput
        ' Rejects any keystroke for which Verifica_Tecla_Integer returns an empty string, so only
        ' integer input is typed into the field.
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text) = "" Then
            e.Handled = True
        End If
    End Sub

    Private Sub Cliente_Busca_LostFocus(sender As Object, e As RoutedEventArgs) Handles Cliente_Busca.LostFocus
        ' Pushes the text first, so that Detalhe_Cli_For resolves before the check. An empty
        ' result (Nothing or 0) is left as it is. A client without an account book gets a notice,
        ' and all three detail values are reset to 0, 0 and an empty string. The same rule is
        ' applied after a lookup selection.
        Me.Cliente_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        If Me.Controlador.Detalhe_Cli_For.Valor_Salvar IsNot Nothing Then
            If Me.Controlador.Detalhe_Cli_For.Valor_Salvar = 0 Then Exit Sub
            If Not Me.Controlador.Cliente_Tem_Conta Then
                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O cliente '" & Me.Controlador.Detalhe_Cli_For.Valor_Detalhe & "' não possui conta caderno.", Me.Cliente_Busca)
                Me.Controlador.Detalhe_Cli_For.Valor_Salvar = 0
                Me.Controlador.Detalhe_Cli_For.Valor_Chave = 0
                Me.Controlador.Detalhe_Cli_For.Valor_Detalhe = ""
            End If
        End If
    End Sub

#End Region

#Region " RECIBO "

    ''' <summary>
    ''' Opens the receipt for the entry just inserted, using the controller's Controlador_Recibo.
    ''' Editing of "Recebemos de" is locked. Focus goes to the print button once the receipt is
    ''' shown, and to B_Novo when it unloads. Its completed searches are marked handled in the same
    ''' way as _Controlador_Pesquisa_Concluida.
    ''' </summary>
    Private Sub Prepara_Recibo()
        Dim Tela_Rec As Tela_Financeiro_Recibo =
               New Tela_Financeiro_Recibo(Me.Controlador.Controlador_Recibo, Nothing)
        Tela_Rec.Controlador.Permite_Alterar_Recebemos_De = False
        AddHandler Tela_Rec.Unloaded, Sub() Me.B_Novo.Focus()
        AddHandler Tela_Rec.Controlador.Pesquisa_Concluida,
             Sub(sender2, e2)
                 Me.Dispatcher.Invoke(
                 Sub()
                     e2.Handled = True
                 End Sub)
             End Sub
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Rec, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True,
                                                    Sub() Tela_Rec.B_Imprimir_Padrao.Focus(), Nothing, True, Nothing)
    End Sub
#End Region

#Region " BOTAO GRAVAR "

    ''' <summary>
    ''' Runs when B_Gravar saves, from a click or F2. Setting e.Ocorreu_Erro reports the failure
    ''' back to the button. A failed permission check stops before the controller is touched.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Controle_Validacao As Control = Me.B_Gravar
        Dim Mensagem_Aux As String = String.Empty

        If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, "Lancamento_Conta_Caderno",
                                                          S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Gravar, Me.B_Gravar, "") = False Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Try
            ' Ordem 0 means a new entry. The kind is read before Gravar_Linha, so the log wording
            ' and the receipt decision describe the entry as it was before saving.
            Dim Acao = If(Me.Controlador.Linha.Ordem = 0, Tipo_Log.Gravacao, Tipo_Log.Alteracao)
            Me.Controlador.Gravar_Linha()

            '  Grava LOG
            Dim Descricao_Log = $"{If(Acao = Tipo_Log.Gravacao, "Gravação", "Alteração")} de Conta Cliente/Caderno. Filial: " &
                   Me.Controlador.Detalhe_Filial.Valor_Chave & If(Me.Controlador.Linha.Descricao <> "", ". Descrição: " & Me.Controlador.Linha.Descricao, "") &
                                ". Cliente: " & Me.Controlador.Detalhe_Cli_For.Valor_Chave &
                                ". Data: " & Format(Me.Controlador.Linha.Data_Emissao, "dd/MM/yyyy") &
                                ". Valor: " & Format(Me.Controlador.Linha.Valor_Base, "###,###,##0.00")

            Me.Grava_Log(Descricao_Log, Acao)

            ' Se for inserção geramos o recibo
            If Acao = Tipo_Log.Gravacao Then
                Prepara_Recibo()
            End If

            ' Verifica se esta sujo os campos
            _DChecker.Start()
        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' VB tests Catch clauses in order. The two validation types must therefore stay ahead
            ' of the general Exception, or their field mapping would never run.
            e.Ocorreu_Erro = True
            Mensagem_Aux = Ex.Message

            ' Maps the failing field name to the control that receives the error mark and gets
            ' focus after the dialog. An unmapped name leaves focus on B_Gravar. Both "Qtde." and
            ' "Qtde_Permissao" mark Quantidade.
            Select Case Ex.Nome_Campo
                Case "Filial"
                    Controle_Validacao = Me.Filial_Busca
                    Filial_Busca.Mensagem_Erro = Ex.Message
                Case "Cliente"
                    Controle_Validacao = Me.Cliente_Busca
                    Cliente_Busca.Mensagem_Erro = Ex.Message
                Case "Vendedor"
                    Controle_Validacao = Me.Vendedor_Busca
                    Vendedor_Busca.Mensagem_Erro = Ex.Message
                Case "Data"
                    Controle_Validacao = Me.Data
                    Me.Data.Mensagem_Erro = Ex.Message
                Case "Qtde."
                    Controle_Validacao = Me.Quantidade
                    Me.Quantidade.Mensagem_Erro = Ex.Message
                Case "Valor"
                    Controle_Validacao = Me.Valor
                    Me.Valor.Mensagem_Erro = Ex.Message
                Case "Codigo_Prod_Serv_Permissao"
                    Controle_Validacao = Me.Produto_Busca
                    Produto_Busca.Mensagem_Erro = Ex.Message
                Case "Descricao_Permissao"
                    Controle_Validacao = Me.Produto_Nome_Busca
                    Produto_Nome_Busca.Mensagem_Erro = Ex.Message
                Case "Qtde_Permissao"
                    Controle_Validacao = Me.Quantidade
                    Me.Quantidade.Mensagem_Erro = Ex.Message
            End Select

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_2Linhas, Nothing, Controle_Validacao)
        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            e.Ocorreu_Erro = True
            Mensagem_Aux = Ex.Message

            ' Only "Valor Base" and "Qtde. Base" are mapped. Any other incorrect field is reported
            ' in the dialog without a field mark.
            Select Case Ex.Nome_Campo
                Case "Valor Base"
                    Controle_Validacao = Me.Valor
                    Me.Valor.Mensagem_Erro = Ex.Message
                Case "Qtde. Base"
                    Controle_Validacao = Me.Quantidade
                    Me.Quantidade.Mensagem_Erro = Ex.Message
            End Select

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_2Linhas, Nothing, Controle_Validacao)
        Catch ex As Exception
            ' Any other failure is shown as "Erro". Controle_Validacao is still B_Gravar here,
            ' because only the validation catches reassign it.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_2Linhas, Nothing, Controle_Validacao)
        End Try
    End Sub

#End Region

#Region " ATALHO DE TECLADO "

    Private Sub Tela_Lancamento_Conta_Caderno_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set up front and reset to False in Case Else, so keys not listed keep routing
        ' normally.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' Focusing B_Gravar before saving takes focus off the edited control. Its
                ' LostFocus handler therefore runs, pushing text and resolving lookups, before
                ' Gravar reads the entry.
                If Me.B_Gravar.IsEnabled Then
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar(False)
                End If
            Case Key.F3
                If Me.ToggleButton_Busca.IsEnabled Then
                    Me.ToggleButton_Busca.IsChecked = Not Me.ToggleButton_Busca.IsChecked
                End If
            Case Key.F5
                If Me.B_Novo.IsEnabled Then
                    Me.B_Novo.Focus()
                    Me.B_Novo_Click()
                End If
            Case Key.Escape
                If Me.Botoes_Controle_Tela.IsEnabled Then
                    Me.Botoes_Controle_Tela.Fechar()
                End If
            Case Key.F7
                ' F7 moves the selection up and F8 moves it down. With no selection, F7 picks the
                ' first row and F8 the last. At either end the selection stays put. Example with 5
                ' rows and index 4 selected: F8 keeps 4, and F7 moves to 3.
                If Me.DataGrid_Resultados.HasItems Then
                    If Me.DataGrid_Resultados.SelectedItems.Count = 0 Then
                        Me.DataGrid_Resultados.SelectedIndex = 0
                    ElseIf Me.DataGrid_Resultados.SelectedIndex > 0 Then
                        Me.DataGrid_Resultados.SelectedIndex -= 1
                    End If

                    Me.DataGrid_Resultados.ScrollIntoView(Me.DataGrid_Resultados.SelectedItem)
                End If
            Case Key.F8
                If Me.DataGrid_Resultados.HasItems Then
                    If Me.DataGrid_Resultados.SelectedItems.Count = 0 Then
                        Me.DataGrid_Resultados.SelectedIndex = Me.DataGrid_Resultados.Items.Count - 1
                    ElseIf Me.DataGrid_Resultados.SelectedIndex < Me.DataGrid_Resultados.Items.Count - 1 Then
                        Me.DataGrid_Resultados.SelectedIndex += 1
                    End If

                    Me.DataGrid_Resultados.ScrollIntoView(Me.DataGrid_Resultados.SelectedItem)
                End If
            Case Key.F11
                ' F11 opens the filter panel, like the button.
                If Me.B_Buscar.IsEnabled Then
                    Me.B_Buscar.Focus()
                    Me.B_Buscar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region " BOTAO EXCLUIR "

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, "Lancamento_Conta_Caderno",
                                                          S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Excluir, Me.B_Apagar, "") = False Then
            Exit Sub
        End If

        ' Ordem 0 means no saved entry is loaded, so there is nothing to delete.
        If Me.Controlador.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Selecione uma conta para apagar.", Me.B_Apagar)
            Exit Sub
        End If

        Dim Mensagem_Aviso = "Deseja realmente apagar essa conta?"

        ' Converts the entry's Situacao text to the enum through Ler_Item. Efetivada,
        ' Efetivada_Fechada_Vencida and SubJudice place a warning before the question, separated
        ' by a blank line.
        Dim Efetivado = {S9_Ambiente.Enumerador.Financeiro.Situacao_Conta.Efetivada,
                             S9_Ambiente.Enumerador.Financeiro.Situacao_Conta.Efetivada_Fechada_Vencida,
                             S9_Ambiente.Enumerador.Financeiro.Situacao_Conta.SubJudice}.Contains(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Financeiro.Situacao_Conta, String)(Me.Controlador.Linha.Situacao, False))


        If Efetivado Then
            Mensagem_Aviso = "Essa conta está efetivada e poderá causar problemas em caixas e relatórios." & vbCrLf & vbCrLf & Mensagem_Aviso
        End If

        ' Confirmation dialog with "Sim" and "Não", where "Não" is the default. The deletion
        ' itself continues in Dialogo_Apagar_Concluido.
        Dim DG = New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Apagar", Mensagem_Aviso, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno_2Linhas, Nothing, Me.B_Apagar)
        AddHandler DG.Dialogo_Concluido, AddressOf Dialogo_Apagar_Concluido
    End Sub

    Private Sub Dialogo_Apagar_Concluido(Dialogo As S9_Funcoes.Dialogo, ev As S9_Funcoes.Dialogo_Concluido_EventArgs)
        ' Only "Sim" and "Não" are offered, so any answer other than "Não" proceeds with the
        ' deletion.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Try
            ' Captured before Apagar_Linha so the log names the deleted row. Example: Ordem 15
            ' with description "Caneta" gives "15 - Caneta".
            Dim Linha_Aux As String = String.Concat(CStr(Me.Controlador.Linha.Ordem), " - ", Me.Controlador.Linha.Descricao)

            Me.Controlador.Apagar_Linha()

#Region " GRAVA LOG APAGAR LINHA "

            ' Grava_Log runs before Nova_Linha, so it still passes the deleted entry's Ordem and
            ' Descricao.
            Me.Grava_Log("Apagou registro: " & Linha_Aux, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Exclusao)

#Region " GRAVA LOG NOVO "

            ' Second log, written through Util.Log with the Limpar action. It is built from Linha
            ' after Apagar_Linha and before Nova_Linha.
            Dim LOG As String = "Apagou registro de ordem: " & Me.Controlador.Linha.Ordem &
                        If(Me.Controlador.Linha.Descricao <> "", ". Descrição: " & Me.Controlador.Linha.Descricao, "")

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Limpar, LOG)
#End Region

#End Region

            ' After a blank entry starts, the selected grid row, if any, is removed from
            ' Controlador.Lista, so the results drop it without a new search.
            Me.Controlador.Nova_Linha()
            If DataGrid_Resultados.SelectedItem IsNot Nothing Then
                Me.Controlador.Lista.Remove(Me.DataGrid_Resultados.SelectedItem)
            End If
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Me.B_Apagar)
        End Try
    End Sub

#End Region

#Region " PROPRIEDADES FINANCEIRAS "

    Private Sub Quantidade_LostFocus(sender As Object, e As RoutedEventArgs) Handles Quantidade.LostFocus
        Try
            ' Recalculates the paid quantity every time the quantity field loses focus. Errors are
            ' shown as a notice and do not block editing.
            Controlador.Recalcular_Qtde_Paga()
        Catch Ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno_2Linhas)
        End Try
    End Sub

#End Region

#Region " Filial "

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Branch lookup, using the typed text as the search and ordered by Nome. Focus moves to
        ' Vendedor_Busca afterwards.
        Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.Vendedor_Busca, Nothing, Me.Filial_Busca.Text, Nothing, Nothing,
                               Nothing, "Nome", Nothing, Nothing, New Thickness(), Me.Filial_Busca, False, False,
                               S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region " CLIENTE - BUSCA "

    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa
        ' Built once with 3 records per page. Photos are fetched only while the full template is
        ' active. Focus moves to Vendedor2_Busca after a selection.
        If _Pesquisa_Cliente Is Nothing Then
            _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)(
            "Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
            ) With {
                            .Controlador = New Classe_Cli_For(FoiCriadoPelaClasseBase:=False, StartandoAutomatico:=True)}
            AddHandler _Pesquisa_Cliente.Alterou_Template,
                Sub(send As Object, Nome_Template As String)
                    _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                End Sub
            With _Pesquisa_Cliente.Controlador.Controlador_Filtro
                .Registros_Pagina = 3
            End With
        End If
        _Pesquisa_Cliente.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Vendedor2_Busca, Me.Cliente_Busca.Text)
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        ' A cancelled or empty selection keeps the current client.
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' The three detail values are written with Desabilita_Buscas set to True, then the flag is
        ' switched back to False.
        Me.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True

        Me.Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        Me.Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        Me.Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

        Me.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
        ' The account-book check and reset match Cliente_Busca_LostFocus, so a client without an
        ' account book cannot stay on the entry by either path.
        If Not Me.Controlador.Cliente_Tem_Conta Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O cliente '" & Me.Controlador.Detalhe_Cli_For.Valor_Detalhe & "' não possui conta caderno.", Me.Cliente_Busca)
            Me.Controlador.Detalhe_Cli_For.Valor_Salvar = 0
            Me.Controlador.Detalhe_Cli_For.Valor_Chave = 0
            Me.Controlador.Detalhe_Cli_For.Valor_Detalhe = ""
        End If
    End Sub

#End Region

#Region " PRODUTO "

    Private Sub Produto_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Produto_Busca.Clicou_Lupa
        ' Built once, with an extra filter screen and a text filter, and shown with a padding of
        ' 5. Photos are fetched only for the full template. Focus moves to Produto_Nome_Busca, and
        ' the chosen row goes to _Pesquisa_Produto_Terminou_Pesquisa.
        If _Pesquisa_Produto Is Nothing Then
            _Pesquisa_Produto = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ) _
                ("Produtos e Serviços - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New Tela_ProdServ_Busca_Filtro,
                 New UC_ProdServ_Filtro_Texto_Adicional,
            )

            AddHandler _Pesquisa_Produto.Alterou_Template,
              Sub(send As Object, Nome_Template As String)
                  _Pesquisa_Produto.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_ProdServ")
              End Sub
        End If

        _Pesquisa_Produto.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Produto_Nome_Busca, Me.Produto_Busca.Text, Padding_Raiz:=New Thickness(5, 5, 5, 5))
    End Sub

    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        ' Cancellation or no selection is ignored. Otherwise the chosen row's code goes through
        ' the full lookup with no grade prompt.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        Buscar_Produto(False, Entidade_Selecionada.Linha_Banco_Dados.Codigo)
    End Sub

    Private Sub Produto_Busca_LostFocus(sender As Object, e As RoutedEventArgs) Handles Produto_Busca.LostFocus
        ' Consumes the one-shot skip set when the grade picker opens or closes, so that focus
        ' change does not trigger another lookup.
        If _Desabilitar_Lost_Focus = True Then
            _Desabilitar_Lost_Focus = False
            Exit Sub
        End If
        Buscar_Produto(False, Me.Produto_Busca.Text)
    End Sub

    Private Sub Produto_Busca_Seta_Cima1(sender As Object, e As Seta_CimaEventArgs) Handles Produto_Busca.Seta_Cima
        ' The up arrow runs the lookup in grade mode. An incomplete grade code then opens the
        ' grade picker instead of only warning.
        e.Handled = True
        Buscar_Produto(True, Me.Produto_Busca.Text)
    End Sub

    ''' <summary>
    ''' Resolves a typed code through Encontra_Produto and writes the product into the controller
    ''' through Setar_Produto. The guard is cleared at the end on every path that reaches it,
    ''' because the catches swallow the errors. It therefore covers only the synchronous run, not
    ''' the time the grade picker stays open.
    ''' </summary>
    Private Sub Buscar_Produto(Esperando_Grade As Boolean, Texto As String)
        Static Prod_Aux As New Funcoes_Util_Dados.Retorno_Encontra_Produto

        If _Buscando_Prod_Serv Then Return
        _Buscando_Prod_Serv = True

        Try
            _Controle_Produto_Grade = False
            Prod_Serv = Funcoes_Util_Dados.Encontra_Produto(Texto)
            ' When Tipo is "V", the field is cleared and no product is set. The guard is released
            ' here because Exit Sub inside the Try skips the final reset.
            If Prod_Serv.Tipo = "V" Then
                _Buscando_Prod_Serv = False
                Me.Produto_Busca.Text = ""
                Exit Sub
            End If

            Setar_Produto(Prod_Serv.Ordem, Prod_Serv.Ordem_Cor, Prod_Serv.Ordem_Tamanho, Prod_Serv.Nome, Prod_Serv.Nome_Cor, Prod_Serv.Nome_Tamanho, Prod_Serv.Codigo, Prod_Serv.Cor, Prod_Serv.Tamanho)

            S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
            ' Shows the code Setar_Produto built, which may include the size and colour suffix.
            Me.Produto_Busca.Text = Me.Controlador.Codigo_Prod_Serv
        Catch Ex As S9_Excecao.Excecoes.Movimento.Codigo_Incompleto_Grade
            ' For an incomplete grade code, the field gets a warning. In grade mode the picker
            ' opens and the next LostFocus is suppressed. Otherwise only the message is shown.
            _Controle_Produto_Grade = True
            Me.Produto_Busca.Mensagem_Atencao = Ex.Message
            If Esperando_Grade Then
                _Desabilitar_Lost_Focus = True
                Tela_Grade()
            Else
                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ex.Message, Me.Produto_Busca)
            End If
        Catch Ex As Exception
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", Ex.Message, Me.Produto_Busca)
        End Try

        _Buscando_Prod_Serv = False
    End Sub

    ''' <summary>
    ''' A product chosen in the simple lookup has no size or colour, so Setar_Produto takes its
    ''' plain branch.
    ''' </summary>
    Private Sub _Pesquisa_Produto_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv) Handles _Pesquisa_Produto.Terminou_Pesquisa
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        Setar_Produto(Entidade_Selecionada.Ordem, 0, 0, Entidade_Selecionada.Nome, Nothing, Nothing, Entidade_Selecionada.Codigo, Nothing, Nothing)
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
    End Sub

    ''' <summary>
    ''' Grade picker seeded with the partial code from the field.
    ''' </summary>
    Private Sub Tela_Grade()
        Dim Tela As New S9_Utilitarios_Dados.Tela_Busca_Produtos_Grade(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Vendedor_Busca, Me.Produto_Busca.Text, Me.Produto_Busca)
        AddHandler Tela.Selecionou_Grade,
            Sub(View As View_Prod_Serv_Grade)
                ' Choosing a grade runs Buscar_Produto again with the complete code, then clears
                ' the guard and the error marks.
                If View IsNot Nothing Then Buscar_Produto(False, View.Codigo)
                _Buscando_Prod_Serv = False
                S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)
            End Sub
        AddHandler Tela.Fechou_Janela,
            Sub()
                ' Closing without a choice sets the skip flag before the dialog appears, so the
                ' dialog's focus change does not trigger another lookup.
                _Desabilitar_Lost_Focus = True
                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Nenhum produto adicionado", Me.Produto_Busca)
                _Buscando_Prod_Serv = False
            End Sub
    End Sub

    ''' <summary>
    ''' Stores the three ordens, then builds the name and code. The suffix form is used only when
    ''' both the size and colour names are non-blank. Right with width 3 pads each part to three
    ''' characters and keeps only the last three. Example: code "1234", size "5" and colour "12"
    ''' give "1234005012" and "Nome - size / colour". The name also becomes the entry's Descricao.
    ''' </summary>
    Private Sub Setar_Produto(Ordem_Prod_Serv As Integer, Ordem_Cor As Integer, Ordem_Tamanho As Integer, Nome As String, Nome_Cor As String, Nome_Tamanho As String, Codigo As String, Codigo_Cor As String, Codigo_Tamanho As String)
        Me.Controlador.Ordem_Prod_Serv = Ordem_Prod_Serv
        Me.Controlador.Ordem_Cor = Ordem_Cor
        Me.Controlador.Ordem_Tamanho = Ordem_Tamanho

        If Not String.IsNullOrWhiteSpace(Nome_Cor) AndAlso
       Not String.IsNullOrWhiteSpace(Nome_Tamanho) Then
            Me.Controlador.Nome_Prod_Serv = Nome & " - " & Nome_Tamanho & " / " & Nome_Cor
            Me.Controlador.Codigo_Prod_Serv = Codigo & Right("000" & Codigo_Tamanho, 3) & Right("000" & Codigo_Cor, 3)
        Else
            Me.Controlador.Nome_Prod_Serv = Nome
            Me.Controlador.Codigo_Prod_Serv = Codigo
        End If
        Me.Controlador.Linha.Descricao = Me.Controlador.Nome_Prod_Serv
        Me.Produto_Busca.Text = Me.Controlador.Codigo_Prod_Serv

    End Sub

#End Region

#Region " VENDEDOR "

    Private Sub Vendedor_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Vendedor_Busca.Clicou_Lupa
        ' The filter is cleared and then fixed to the values below, with 3 records per page. The
        ' second seller lookup uses the same settings.
        If _Pesquisa_Vendedor Is Nothing Then
            _Pesquisa_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
            "Vendedores - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
            New Tela_Funcionarios_Busca_Filtro,
            ) With {
                            .Controlador = New Classe_Funcionarios(FoiCriadoPelaClasseBase:=False, StartandoAutomatico:=True)}

            With _Pesquisa_Vendedor.Controlador.Controlador_Filtro
                .Limpar_Propriedades()
                .Todos_Ativo_Inativo = False
                .Ativo = True
                .Registros_Pagina = 3
                .Vendedor = True
                .Todos_Vendedor_Tecnico = False
                .Vendedor_Tecnico = False
            End With
            AddHandler _Pesquisa_Vendedor.Alterou_Template,
              Sub(send As Object, Nome_Template As String)
                  _Pesquisa_Vendedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
              End Sub
        End If
        _Pesquisa_Vendedor.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Cliente_Busca, Me.Vendedor_Busca.Text)
    End Sub

    ''' <summary>
    ''' Cancelled or empty results keep the current seller. Apelido is the value shown in the field.
    ''' </summary>
    Private Sub _Pesquisa_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor.Terminou_Pesquisa
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        Me.Controlador.Detalhe_Vendedor.Desabilita_Buscas = True

        Me.Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        Me.Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
        Me.Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido

        Me.Controlador.Detalhe_Vendedor.Desabilita_Buscas = False
    End Sub

    Private Sub Vendedor2_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Vendedor2_Busca.Clicou_Lupa
        ' Same setup as the first seller lookup, but it writes to Detalhe_Vendedor2 and hands
        ' focus to Produto_Busca.
        If _Pesquisa_Vendedor2 Is Nothing Then
            _Pesquisa_Vendedor2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
            "Vendedores - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
            New Tela_Funcionarios_Busca_Filtro,
            ) With {
                            .Controlador = New Classe_Funcionarios(FoiCriadoPelaClasseBase:=False, StartandoAutomatico:=True)}

            With _Pesquisa_Vendedor2.Controlador.Controlador_Filtro
                .Limpar_Propriedades()
                .Todos_Ativo_Inativo = False
                .Ativo = True
                .Registros_Pagina = 3
                .Vendedor = True
                .Todos_Vendedor_Tecnico = False
                .Vendedor_Tecnico = False
            End With
            AddHandler _Pesquisa_Vendedor2.Alterou_Template,
              Sub(send As Object, Nome_Template As String)
                  _Pesquisa_Vendedor2.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
              End Sub
        End If
        _Pesquisa_Vendedor2.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Produto_Busca, Me.Vendedor2_Busca.Text)
    End Sub

    Private Sub _Pesquisa_Vendedor2_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor2.Terminou_Pesquisa
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        Me.Controlador.Detalhe_Vendedor2.Desabilita_Buscas = True

        Me.Controlador.Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
        Me.Controlador.Detalhe_Vendedor2.Valor_Chave = Entidade_Selecionada.Codigo
        Me.Controlador.Detalhe_Vendedor2.Valor_Detalhe = Entidade_Selecionada.Apelido

        Me.Controlador.Detalhe_Vendedor2.Desabilita_Buscas = False
    End Sub

#End Region

#Region " LOG "

    ''' <summary>
    ''' Writes the log entry with the current Linha's Ordem and Descricao and the current branch.
    ''' Callers must call it while Linha is still the entry concerned, which is why deletion calls
    ''' it before Nova_Linha.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Financeiro_Contas_Caderno, Tela_Enum, Tipo,
                                               S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Nenhum_Nivel, Descricao,
                                               Me.Controlador.Linha.Ordem, 0, Me.Controlador.Linha.Descricao,
                                               S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

#End Region

    ''' <summary>
    ''' _Tela_Busca is ReadOnly, so it can only be assigned in the constructor. The DataContexts are
    ''' set after InitializeComponent so the bindings resolve against the controller and its Filtro.
    ''' The DirtyChecker covers Grid_Conteudo, and SetEnabled False turns tracking off for
    ''' Grid_Busca_Geral.
    ''' </summary>
    Public Sub New()
        Me._Tela_Busca = New Tela_Conta_Caderno_Lancamento_Buscas(Me)

        Me.InitializeComponent()
        Me.DataContext = Me.Controlador
        Me._Tela_Busca.DataContext = Me.Controlador.Filtro
        _DChecker = New S9_DirtyChecker.DirtyChecker With {.Container = Me.Grid_Conteudo}
        S9_DirtyChecker.DirtyChecker.SetEnabled(Me.Grid_Busca_Geral, False)


    End Sub

    ''' <summary>
    ''' Ordem_Filial or Ordem_Cliente greater than 0 sets that detail. Otherwise the detail is
    ''' undone and cleared, and CInt(Nothing) is 0. Date, value and quantity are applied only when
    ''' given. The movement link needs both the sequence and the Ordem greater than 0: a Nothing
    ''' argument makes the nullable comparison Nothing, which If treats as False, so the else branch
    ''' clears the link. The product ordens are always copied, but the code is kept only when
    ''' Ordem_Prod_Serv is greater than 0.
    ''' </summary>
    Public Sub New(Ordem_Filial As Integer, Ordem_Cliente As Integer,
                   Data_Atm As DateTime?, Valor As Decimal?, Quantidade As Decimal?, Saida_Ou_Entrada As S9_Ambiente.Enumerador.Tipo_Operacao?,
                   Ordem_Prod_Serv As Integer, Ordem_Cor As Integer, Ordem_Tamanho As Integer,
                   Codigo_Prod_Serv As String,
                   Ordem_Movimento_Gerado As Integer?, Sequencia_Movimento_Gerado As Long?)
        Me.New()
        ' Prefill is deferred until the controller raises Pesquisa_Concluida, so the values land
        ' after its own loading. The values are applied only on the first completed search.
        Dim Prefill_Aplicado As Boolean = False
        ' Prefill_Aplicado is a local captured by this lambda, so each instance built this way
        ' keeps its own once-only flag.
        AddHandler Me._Controlador.Pesquisa_Concluida,
            Sub(send, e)
                If Prefill_Aplicado Then Return
                Prefill_Aplicado = True
#Region " Novo Lançamento "
                Me.Controlador.Nova_Linha()
#End Region
#Region " Defini Filial "
                If Ordem_Filial > 0 Then
                    Me.Controlador.Detalhe_Filial.Valor_Salvar = Ordem_Filial
                Else
                    Me.Controlador.Detalhe_Filial.Desfazer_Alteracoes()
                    Me.Controlador.Detalhe_Filial.Valor_Salvar = Nothing
                    Me.Controlador.Detalhe_Filial.Valor_Detalhe = Nothing
                    Me.Controlador.Detalhe_Filial.Valor_Chave = CInt(Nothing)
                End If
#End Region
#Region " Defini Cliente "
                If Ordem_Cliente > 0 Then
                    Me.Controlador.Detalhe_Cli_For.Valor_Salvar = Ordem_Cliente
                Else
                    Me.Controlador.Detalhe_Cli_For.Desfazer_Alteracoes()
                    Me.Controlador.Detalhe_Cli_For.Valor_Salvar = Nothing
                    Me.Controlador.Detalhe_Cli_For.Valor_Detalhe = Nothing
                    Me.Controlador.Detalhe_Cli_For.Valor_Chave = CInt(Nothing)
                End If
#End Region
#Region " Defini Data "
                If Data_Atm IsNot Nothing Then
                    Me.Controlador.Linha.Data_Emissao = Data_Atm
                End If
#End Region
#Region " Defini Valor "
                If Valor IsNot Nothing Then
                    Me.Controlador.Linha.Valor_Base = Valor
                End If
#End Region
#Region " Defini Quantidade "
                If Quantidade IsNot Nothing Then
                    Me.Controlador.Linha.Qtde_Base = Quantidade
                End If
#End Region
#Region " Defini Movimento (Sequência e Ordem) "
                If Sequencia_Movimento_Gerado > 0 AndAlso
                    Ordem_Movimento_Gerado > 0 Then
                    Me.Controlador.Detalhe_Movimento_Gerado.Desfazer_Alteracoes()
                    Me.Controlador.Detalhe_Movimento_Gerado.Valor_Salvar = Sequencia_Movimento_Gerado
                    Me.Controlador.Detalhe_Movimento_Gerado.Selecao_Concluida(Ordem_Movimento_Gerado)
                Else
                    Me.Controlador.Detalhe_Movimento_Gerado.Desfazer_Alteracoes()
                    Me.Controlador.Detalhe_Movimento_Gerado.Selecao_Concluida(CInt(Nothing))
                    Me.Controlador.Detalhe_Movimento_Gerado.Valor_Salvar = Nothing
                    Me.Controlador.Detalhe_Movimento_Gerado.Valor_Detalhe = Nothing
                    Me.Controlador.Detalhe_Movimento_Gerado.Valor_Chave = Nothing
                End If
#End Region
#Region " Defini Saida/Entrada "
                If Saida_Ou_Entrada IsNot Nothing Then
                    Me.Controlador.Saida_Ou_Entrada = Saida_Ou_Entrada
                Else
                    Me.Controlador.Saida_Ou_Entrada = Nothing
                End If
#End Region
#Region " Defini Produto "
                Me.Controlador.Ordem_Prod_Serv = Ordem_Prod_Serv
                Me.Controlador.Ordem_Cor = Ordem_Cor
                Me.Controlador.Ordem_Tamanho = Ordem_Tamanho

                If Ordem_Prod_Serv > 0 Then
                    Me.Controlador.Codigo_Prod_Serv = Codigo_Prod_Serv
                Else
                    Me.Controlador.Codigo_Prod_Serv = Nothing
                End If
                Me.Controlador.Detalhe_Prod_Serv.Desfazer_Alteracoes()
#End Region

            End Sub
    End Sub

End Class
