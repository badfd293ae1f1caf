' Holds the behaviour of a receivables/payables search filter screen. It moves filter item grids
' into the general options panel and prepares the screen once on its first load. It also maps
' function keys to the screen's buttons and opens lookup dialogs for branch, cash register,
' customer/supplier and seller. Every lookup result lands in the detail objects of
' Controlador.Pesquisa_Filtro, which is the single store the search reads from. The customer and
' seller dialogs live in the _Pesquisa_Cliente and _Pesquisa_Vendedor fields only from the
' magnifier click until their Terminou_Pesquisa handler releases them. IsRefreshPending keeps the
' one-time setup from running twice.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports S9_Funcoes.Funcoes

Partial Public Class AccountsSearchScreen
    Inherits System.Windows.Controls.UserControl

#Region " Métodos "

    ''' <summary>
    ''' Translates a filter item code into the Grid that holds that filter's controls. Each case
    ''' compares Codigo with the code that Ex_Enumeradores.Ler_Codigo yields for one
    ''' Itens_Filtro_Pesquisa member, and the first match wins. Two cases point at grids whose names
    ''' differ from their enum member: Lote_Cartao_Pagamento maps to Grid_Geral_Lote_Cartao and
    ''' Fornecedor_da_Custodia maps to Grid_Geral_Fornecedor_Custodia.
    ''' </summary>
    Private Function Retorna_Grid_Conteudo(ByVal Codigo As String) As Grid

        ' Starts as Nothing so that a code matching no case comes back as Nothing, which
        ' Ajusta_Item treats as "nothing to move".
        Dim Grid_Item_Filtro As Grid = Nothing

        Select Case Codigo

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Administradora_Cartao)

                Grid_Item_Filtro = Grid_Geral_Administradora_Cartao

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Bandeira)

                Grid_Item_Filtro = Grid_Geral_Bandeira

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Banco)

                Grid_Item_Filtro = Grid_Geral_Banco

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Caixa)

                Grid_Item_Filtro = Grid_Geral_Caixa

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Centro_Custos)

                Grid_Item_Filtro = Grid_Geral_Centro_Custos

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Cliente)

                Grid_Item_Filtro = Grid_Geral_Cliente

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Competencia)

                Grid_Item_Filtro = Grid_Geral_Competencia

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Conta_Bancaria)

                Grid_Item_Filtro = Grid_Geral_Conta_Bancaria

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Cupom_Fiscal)

                Grid_Item_Filtro = Grid_Geral_Cupom_Fiscal

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Data_Protestado)

                Grid_Item_Filtro = Grid_Geral_Data_Protestado

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Descricao)

                Grid_Item_Filtro = Grid_Geral_Descricao

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Emissao)

                Grid_Item_Filtro = Grid_Geral_Emissao

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Lote_Cartao_Pagamento)

                Grid_Item_Filtro = Grid_Geral_Lote_Cartao

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Nosso_Numero)

                Grid_Item_Filtro = Grid_Geral_Nosso_Numero

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Nota_Fiscal)

                Grid_Item_Filtro = Grid_Geral_Nota_Fiscal

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Numero_Cartao)

                Grid_Item_Filtro = Grid_Geral_Numero_Cartao

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Numero_Cheque)

                Grid_Item_Filtro = Grid_Geral_Numero_Cheque

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Parcela)

                Grid_Item_Filtro = Grid_Geral_Parcela

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Plano_Contas)

                Grid_Item_Filtro = Grid_Geral_Plano_Contas

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Quitacao)

                Grid_Item_Filtro = Grid_Geral_Quitacao

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Sequencia)

                Grid_Item_Filtro = Grid_Geral_Sequencia

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Tipo_Conta)

                Grid_Item_Filtro = Grid_Geral_Tipo_Conta

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Valor)

                Grid_Item_Filtro = Grid_Geral_Valor

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Vencimento)

                Grid_Item_Filtro = Grid_Geral_Vencimento

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Vendedor)

                Grid_Item_Filtro = Grid_Geral_Vendedor

            Case Ex_Enumeradores.Ler_Codigo(Financeiro.Itens_Filtro_Pesquisa.Fornecedor_da_Custodia)

                Grid_Item_Filtro = Grid_Geral_Fornecedor_Custodia

        End Select

        Return Grid_Item_Filtro

    End Function
    ''' <summary>
    ''' Moves the filter grid for Codigo into Grid_Opcoes_Gerais and places it at row Posicao.
    ''' Unknown codes are ignored.
    ''' </summary>
    Private Sub Ajusta_Item(ByVal Codigo As String, ByVal Posicao As Integer)

        Dim Grid_Item_Filtro As Grid = Retorna_Grid_Conteudo(Codigo)

        If Grid_Item_Filtro IsNot Nothing Then

            ' Saves the grid's current row in Tag before it is moved, because SetRow below
            ' overwrites that attached value and the old position would otherwise be lost.
            Grid_Item_Filtro.Tag = Grid.GetRow(Grid_Item_Filtro)

            ' A WPF element can belong to only one panel, and Adding it while another panel still
            ' holds it fails. It is therefore detached from both possible current parents before
            ' being added.
            Grid_Geral.Children.Remove(Grid_Item_Filtro)
            Grid_Opcoes_Fixas.Children.Remove(Grid_Item_Filtro)

            Grid_Opcoes_Gerais.Children.Add(Grid_Item_Filtro)
            ' The row is set after the grid joins its new parent, so Posicao indexes the rows of
            ' Grid_Opcoes_Gerais.
            Grid.SetRow(Grid_Item_Filtro, Posicao)

        End If

    End Sub

#End Region

#Region " Telas "

    ''' <summary>
    ''' Runs on every Loaded event, and Loaded can fire again when the control re-enters the visual
    ''' tree. The expander setting is refreshed on each load, but the rest of the setup runs only
    ''' once.
    ''' </summary>
    Private Sub Tela_Contas_Receber_Busca_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Controle_Expander = Controlador.Pesquisa_Filtro.Controlador_Financeiro_Contas_Filtros_Configuracoes.Sempre_Mostrar

        ' After the first load only the focus is restored. This keeps the reorganisation and the
        ' recording of initial values from running again and overwriting the user's current filter
        ' state.
        If IsRefreshPending Then

            Grupo_Parcelamentos.Focus()

            Exit Sub

        End If

        IsRefreshPending = True

        Organiza_Tela()

        ' Initial values are recorded after the screen is organised and before change
        ' notifications are sent. The clear button later restores this same snapshot.
        Controlador.Pesquisa_Filtro.Gravar_Valores_Iniciais_Das_Propriedades()

        Envia_Propriedade_Alterada_Das_Propriedades_Da_Tela()

        'Define  o grupo de Formas de Pagamento Aberto
        Dim Contador_Grupos As Integer = 0

        ' Counts how many payment-form groups this screen allows so that a single allowed group
        ' can be opened automatically.
        If Permite_Forma_Grupo_Parcelamentos Then Contador_Grupos += 1
        If Permite_Forma_Grupo_Cheques Then Contador_Grupos += 1
        If Permite_Forma_Grupo_Cartoes Then Contador_Grupos += 1

        ' Auto-checking happens only when at most one group is allowed. For example, with only
        ' cheques allowed the count is 1 and Grupo_Cheques is checked. With two or more groups
        ' allowed none is pre-opened, and with zero nothing changes.
        If Contador_Grupos <= 1 Then

            If Permite_Forma_Grupo_Parcelamentos Then Grupo_Parcelamentos.IsChecked = True
            If Permite_Forma_Grupo_Cheques Then Grupo_Cheques.IsChecked = True
            If Permite_Forma_Grupo_Cartoes Then Grupo_Cartoes.IsChecked = True

        End If

        ' In fiscal mode the options menu is hidden entirely rather than disabled.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then

            Menu_Opcoes.Visibility = Windows.Visibility.Collapsed

        End If

    End Sub

    ''' <summary>
    ''' With automatic closing, the screen is first hidden by Modulo_Animacoes and
    ''' RaiseSearchCancelled runs as the completion callback, so listeners hear of the cancel only
    ''' after the hide. Otherwise Cancelou_Pesquisa is raised at once and closing is left to the
    ''' listener.
    ''' </summary>
    Private Sub B_Cancelar_Contas_Rec_Busca_Click()

        If _Fechar_Automatico Then

            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf RaiseSearchCancelled, False, Nothing)
        Else

            RaiseEvent Cancelou_Pesquisa()
        End If

    End Sub
    ''' <summary>
    ''' Resets the filter to the snapshot taken on first load, then removes any validation messages
    ''' left on this screen's fields, such as the branch error set by the cash lookup.
    ''' </summary>
    Private Sub B_Limpar_Contas_Rec_Busca_Click()

        Controlador.Pesquisa_Filtro.Limpar_Valores_E_Setar_Valores_Iniciais()

        Funcoes.Limpa_Mensagens_Erro(Me)

    End Sub

    ''' <summary>
    ''' Handles the screen's keyboard shortcuts: F4 cheque, F11 search, F5 clear and Escape cancel.
    ''' </summary>
    Private Sub Tela_Cli_For_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown

        ' The event is marked handled up front and unmarked only in Case Else. The four shortcut
        ' keys are therefore consumed even when their button is disabled, while every other key
        ' keeps routing.
        e.Handled = True

        Select Case e.Key

            Case Key.F4

                ' F4 also requires the cheque button to be visible, because a hidden button can
                ' still report IsEnabled as True.
                If B_Cheque.IsEnabled AndAlso B_Cheque.IsVisible Then

                    B_Cheque_Click()

                End If

            Case Key.F11

                If B_Buscar_Contas_Rec_Busca.IsEnabled Then

                    ' Focus moves to the search button before the click, so a text box still being
                    ' edited loses focus first. This matters for bindings that update their source
                    ' on focus loss.
                    B_Buscar_Contas_Rec_Busca.Focus()

                    B_Buscar_Contas_Rec_Busca_Click()

                End If

            Case Key.F5

                If B_Limpar_Contas_Rec_Busca.IsEnabled Then B_Limpar_Contas_Rec_Busca_Click()

            Case Key.Escape

                If B_Cancelar_Contas_Rec_Busca.IsEnabled Then B_Cancelar_Contas_Rec_Busca_Click()

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

#Region " Buscas "

    ''' <summary>
    ''' Realiza a Pesquisa de Filial Selecionado para ao Clicar na Lupa
    ''' </summary>    
    Private Sub Filial_Busca_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa

        ' Opens the branch lookup seeded with the text already typed in Filial_Busca. Selecionar
        ' writes the chosen branch back into that same field.
        Controlador.Pesquisa_Filtro.Detalhe_Filial.Selecionar(Tela_Raiz_Contas_Rec_Busca, _
                                                              Tela_Em_Si_Contas_Rec_Busca, _
                                                              "Filiais - Busca", _
                                                              Filial_Busca, _
                                                              Nothing, _
                                                              Filial_Busca.Text, _
                                                              Nothing, _
                                                              Nothing, _
                                                              Nothing, _
                                                              "", _
                                                              Nothing, _
                                                              Nothing, _
                                                              New Thickness(), _
                                                              Nothing, _
                                                              False, _
                                                              False, _
                                                              Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, _
                                                              Nothing, _
                                                              0, _
                                                              True, _
                                                              True, _
                                                              True, _
                                                              "")

    End Sub
    ''' <summary>
    ''' Realiza a Pesquisa de Caixa Selecionado para ao Clicar na Lupa
    ''' </summary>    
    Private Sub Caixa_Busca_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Caixa_Busca.Clicou_Lupa

        ' The cash lookup depends on a branch. The typed branch text is copied into
        ' Detalhe_Filial.Valor_Chave first, with empty text becoming 0.
        If Not String.IsNullOrEmpty(Filial_Busca.Text) Then

            Controlador.Pesquisa_Filtro.Detalhe_Filial.Valor_Chave = CInt(Filial_Busca.Text)

        Else

            Controlador.Pesquisa_Filtro.Detalhe_Filial.Valor_Chave = 0

        End If

        ' The test is on Valor_Salvar, not on Valor_Chave. A zero there stops the lookup, marks
        ' the branch field with an error and shows a warning whose callback returns focus to the
        ' installments group.
        If Controlador.Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar = 0 Then

            Filial_Busca.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."

            Dialogo.Exibir(Tela_Raiz_Contas_Rec_Busca,
                           Tela_Em_Si_Contas_Rec_Busca,
                           "Atenção",
                           "O campo 'Filial' deve ser preenchido.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           Nothing,
                           New Dialogo.CallBack_Opcional(AddressOf FocusInstallmentGroup),
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)

            Exit Sub

        End If

        ' Only the caption, target and seed arguments are given, and the rest take Selecionar's
        ' defaults. The description goes to Caixa_Nome and the search text comes from Caixa_Busca.
        Controlador.Pesquisa_Filtro.Detalhe_Caixa.Selecionar(
                                        Tela_Raiz_Contas_Rec_Busca,
                                        Tela_Em_Si_Contas_Rec_Busca,
                                        "Caixas - Busca",
                                        Caixa_Nome,
                                        Nothing,
                                        Valor_Busca:=Caixa_Busca.Text, Tela_Filha:=Caixa_Busca)

    End Sub
    ''' <summary>
    ''' Realiza a Pesquisa de Cliente para ao Clicar na Lupa
    ''' </summary>   
    Private Sub Cliente_Busca_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' A new customer/supplier search is built on every magnifier click and stored in a field,
        ' so that the Terminou_Pesquisa handler declared with Handles attaches to it. The array
        ' lists the simple, medium and full layouts the dialog can switch between.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For) _
            (_Nome_Cli_For & " - Busca",
             {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
             "Estilo_Expander_Busca_Financeiro",
             "Estilo_Borda_Externa_Financeiro",
             "Nome",
             New CustomerSupplierSearchFilterView,
             Nothing,
             Nothing,
             False,
             False,
             Nothing,
             "",
             "Últimos Acessados",
             Nothing,
             True,
             Nothing,
             False,
             Ambiente.Versao_Shop.Padrao,
             New Classe_Cli_For(False, True),
             Nothing,
             Nothing,
             "",
             Nothing)

        AddHandler _Pesquisa_Cliente.Alterou_Template, AddressOf OnClientTemplateChanged

        ' Photos are searched only when the dialog opens in the full layout
        ' "Busca_Completa_CliFor". OnClientTemplateChanged handles later layout changes.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' Restricts the dialog to active records, three per page, and to exactly one party type.
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro

            .Todos_Ativo_Inativo = False
            .Ativo = True

            ' The type follows the account direction. For receivables only customers are listed,
            ' and for any other direction only suppliers are listed.
            If Controlador.Tipo_RecPag = Financeiro.Pagar_Receber.Receber Then

                .Tipo_Cliente = True
                .Tipo_Fornecedor = False

            Else

                .Tipo_Cliente = False
                .Tipo_Fornecedor = True

            End If

            .Tipo_Comissionado = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Registros_Pagina = 3


        End With

        Me._Pesquisa_Cliente.Abrir_Selecao(Me._Tela_Raiz_Pai, Me.Tela_Em_Si_Contas_Rec_Busca, Me.Check_Vendedor, Me.Cliente_Busca.Text, New Thickness(10), Me.Cliente_Busca, False, True, True, True, True)

    End Sub
    ''' <summary>
    ''' Runs when the customer/supplier dialog closes. A Nothing selection, as on cancel, leaves the
    ''' filter values as they were.
    ''' </summary>
    Private Sub _Pesquisa_Comissionado_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Cli_For) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        ' The code, order and name are written while Desabilita_Buscas is True, and the flag is
        ' cleared right after the three assignments.
        Controlador.Pesquisa_Filtro.Detalhe_Cli_For.Desabilita_Buscas = True

        If Entidade_Selecionada IsNot Nothing Then

            Controlador.Pesquisa_Filtro.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Pesquisa_Filtro.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Pesquisa_Filtro.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

        End If

        Controlador.Pesquisa_Filtro.Detalhe_Cli_For.Desabilita_Buscas = False

        ' Releasing the field ends this dialog's life. The next magnifier click builds a fresh
        ' instance with its own handlers.
        _Pesquisa_Cliente = Nothing

    End Sub
    ''' <summary>
    ''' Realiza a Pesquisa de Vendedor/Técnico para ao Clicar na Lupa
    ''' </summary>   
    Private Sub Vendedor_Busca_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Vendedor_Busca.Clicou_Lupa

        ' Built the same way as the customer search, but over employees. This dialog opens without
        ' the photo setting used for customers.
        _Pesquisa_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios) _
            ("Vendedores - Busca",
             {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
             "Estilo_Expander_Busca_Financeiro",
             "Estilo_Borda_Externa_Financeiro",
             "Nome",
             New Tela_Funcionarios_Busca_Filtro,
             Nothing,
             Nothing,
             False,
             False,
             Nothing,
             "",
             "Últimos Acessados",
             Nothing,
             True,
             Nothing,
             False,
             Ambiente.Versao_Shop.Padrao,
             New Classe_Funcionarios(False, False),
             Nothing,
             Nothing,
             "",
             Nothing)

        AddHandler _Pesquisa_Vendedor.Alterou_Template, AddressOf OnSellerTemplateChanged

        With _Pesquisa_Vendedor.Controlador.Controlador_Filtro

            ' Filter properties are cleared first, then set to active sellers only, three per
            ' page. The combined seller/technician options stay off.
            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Vendedor_Tecnico = False

        End With

        Me._Pesquisa_Vendedor.Abrir_Selecao(Me._Tela_Raiz_Pai, Me.Tela_Em_Si_Contas_Rec_Busca, Me.Check_Descricao, Me.Vendedor_Busca.Text, New Thickness(10), Me.Vendedor_Busca, False, True, True, True, True)

    End Sub
    ''' <summary>
    ''' Mirrors the customer handler, but the detail text shown is the employee's Apelido rather
    ''' than a name. The code and order are stored under the same Valor_Chave and Valor_Salvar
    ''' convention.
    ''' </summary>
    Private Sub _Pesquisa_Tecnico_Vendedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Vendedor.Terminou_Pesquisa

        Controlador.Pesquisa_Filtro.Detalhe_Vendedor.Desabilita_Buscas = True

        If Entidade_Selecionada IsNot Nothing Then

            Controlador.Pesquisa_Filtro.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Pesquisa_Filtro.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Pesquisa_Filtro.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido

        End If

        Controlador.Pesquisa_Filtro.Detalhe_Vendedor.Desabilita_Buscas = False

        _Pesquisa_Vendedor = Nothing

    End Sub

#End Region

End Class
