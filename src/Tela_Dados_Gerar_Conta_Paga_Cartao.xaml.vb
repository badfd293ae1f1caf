' Drives a WPF data-entry screen where the user fills in the data for a paid account tied to a
' card, bound to a controller object passed in from outside. When it loads with already validated
' data, it snapshots the supplier and chart-of-accounts selections and the other transferable
' fields into a second controller, so that leaving with Escape or Back can restore them.
' Confirming runs the controller's validation, hides the screen and then raises Confirmou; a
' missing-field error instead puts the message on the matching control and moves focus there. A
' supplier search popup and a chart-of-accounts selector write their choices back into the
' controller's detail objects.
Imports S9_Classes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Ambiente
Imports System.Windows
Imports System.Windows.Input

Partial Public Class Tela_Dados_Gerar_Conta_Paga_Cartao

    'Classes e variáveis
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Public ReadOnly Property Controlador As Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao
    ''' <summary>
    ''' Snapshot of the controller's values taken by Copiar_Dados and read back by Voltar; it stays
    ''' Nothing until a load happens while Validou_Dados is True.
    ''' </summary>
    Private Property _Controlador_Aux As Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao
    Private _Tela_Pai As ReceiptPaymentScreen
    ''' <summary>
    ''' Resolved lazily by walking the visual tree, so it is found only once the screen is part of a
    ''' ReceiptPaymentScreen, and the result is cached in _Tela_Pai after that.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As ReceiptPaymentScreen
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of ReceiptPaymentScreen)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

#Region "Eventos"

    ''' <summary>
    ''' Raised only after a successful validation, and only from the callback given to Ocultar_Tela,
    ''' so listeners run after the screen has been hidden.
    ''' </summary>
    Event Confirmou()

#End Region

#Region "Construtores"

    Public Sub New(Controlador As Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao)

        ' Esta chamada é necessária pelo designer.
        InitializeComponent()
        Valor_Cobrado.Focus()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        _Controlador = Controlador
        Me.DataContext = Controlador
    End Sub

#End Region

#Region "Funções"

    Private Sub Tela_Dados_Gerar_Conta_Paga_Cartao_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked as handled up front; the Case Else branch gives back every key other than Escape,
        ' F2 and F5.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                Voltar()

            Case Key.F2

                ' F2 works like the save button: focus moves to B_Lancar first, then Gravar(False)
                ' leads to its Valida_Gravacao event and into Confirmar.
                B_Lancar.Focus()
                B_Lancar.Gravar(False)

            Case Key.F5

                ' F5 only clears the controller's data and leaves the screen open, unlike Escape.
                Cancelar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Confirmar(ByVal e As JaltaRioControls.Valida_GravacaoEventArgs)

        Try

            ' Both flags are reset before validating, so a validation that throws leaves
            ' Validou_Dados False; Voltar will then clear the data instead of restoring the
            ' snapshot.
            e.Ocorreu_Erro = False
            Controlador.Validou_Dados = False

            Controlador.Validar_Dados()

            Ocultar_Tela(Me, 300, 0, True, Sub()
                                               RaiseEvent Confirmou()
                                           End Sub, False, Nothing)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            Dim Elemento_Foco As FrameworkElement
            Dim Men As String

            ' Focus falls back to B_Lancar when the field name matches none of the four cases; for
            ' example, Nome_Campo "Fornecedor" puts the message on Cliente_Busca and moves focus
            ' there.
            Men = ex.Message
            Elemento_Foco = B_Lancar

            Select Case ex.Nome_Campo

                Case "Valor"

                    Valor_Cobrado.Mensagem_Erro = Men
                    Elemento_Foco = Valor_Cobrado

                Case "Fornecedor"

                    Cliente_Busca.Mensagem_Erro = Men
                    Elemento_Foco = Cliente_Busca

                Case "Plano de Contas 3"

                    Plano3_Busca.Mensagem_Erro = Men
                    Elemento_Foco = Plano3_Busca

                Case "Descrição"

                    Campo_Descricao.Mensagem_Erro = Men
                    Elemento_Foco = Campo_Descricao

            End Select

            ' Tells the save button that the save failed.
            e.Ocorreu_Erro = True

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Elemento_Foco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            ' Any other error is shown without a focus target and with no field marked.
            e.Ocorreu_Erro = True

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub B_Cancelar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Cancelar.Click

        Cancelar()

    End Sub

    Private Sub Voltar()

        ' Without a validated state there is nothing to restore, so the entries are discarded;
        ' otherwise the values saved by Copiar_Dados are written back and replace whatever was
        ' edited on this visit.
        If Not Controlador.Validou_Dados Then
            Controlador.Limpar_Dados()
        Else

            ' The stored and displayed values of the two detail objects are copied explicitly,
            ' field by field, alongside the general Transfere_Dados call.
            Controlador.Detalhe_Cli_For.Valor_Salvar = _Controlador_Aux.Detalhe_Cli_For.Valor_Salvar
            Controlador.Detalhe_Cli_For.Valor_Detalhe = _Controlador_Aux.Detalhe_Cli_For.Valor_Detalhe

            Controlador.Detalhe_Plano_Contas3.Valor_Salvar = _Controlador_Aux.Detalhe_Plano_Contas3.Valor_Salvar
            Controlador.Detalhe_Plano_Contas3.Valor_Detalhe = _Controlador_Aux.Detalhe_Plano_Contas3.Valor_Detalhe

            ' Copies from the snapshot into the live controller, the reverse of the call in
            ' Copiar_Dados.
            Transfere_Dados(_Controlador_Aux, Controlador, Nothing, Nothing, False)

        End If

        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    Private Sub Cancelar()

        ' Clears the controller without restoring or hiding anything.
        Controlador.Limpar_Dados()

    End Sub

    Private Sub Cliente_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa

        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor",
                                                                                                                                               "Busca_Media_CliFor",
                                                                                                                                               "Busca_Completa_CliFor"},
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
                                                              Ambiente.Versao_Shop.Dados,
                                                              New Classe_Cli_For(False, False),
                                                              Nothing,
                                                              Nothing,
                                                              "",
                                                              Nothing)

        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub()
                                                                      ' Any template change turns photo search on, even
                                                                      ' though the initial value below depends on the
                                                                      ' starting layout.
                                                                      _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
                                                                  End Sub

        ' Photo search starts on only when the popup opens in the "Busca_Completa_CliFor" layout.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro

            ' After the filter is reset, the search is limited to active suppliers, with every
            ' other person type turned off and three records per page.
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Registros_Pagina = 3
            .Ativo = True

        End With

        ' The popup is given at least the current size of this screen.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        ' The text already typed in Cliente_Busca is passed in as the starting search text.
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Em_Si, Relatorio.Retorno_Foco,
                                  Cliente_Busca.Text,
                                  New Thickness(15, 35, 65, 35),
                                  Cliente_Busca, False, False, True, True, True)

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        ' A cancelled search leaves the current supplier unchanged.
        If Cancelado Then Exit Sub

        ' The three writes are wrapped by setting Desabilita_Buscas to True and back to False:
        ' Codigo goes to Valor_Chave, Ordem to Valor_Salvar and Nome to Valor_Detalhe.
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True

        Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

        Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub

    Private Sub Plano3_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano3_Busca.Clicou_Lupa

        ' The selector belongs to the controller's own detail object and opens with the text
        ' currently in Plano3_Busca.
        With _Controlador.Detalhe_Plano_Contas3
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 3 - Busca",
                        Plano3_Busca, Nothing, Plano3_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                        New Thickness(200, 70, 200, 70), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                        Nothing, 0, True, True, True, "")
        End With

    End Sub

    Private Sub B_Ajuda_Gera_Conta_Paga_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Gera_Conta_Paga.MouseUp

        ' Static, so the popup reference lasts between clicks; a new help popup opens only when
        ' none exists yet or the last one reports Fechado, so repeated clicks do not stack popups.
        Static Tela_Ajuda As Tela_Ajuda_Gerar_Conta_Paga

        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Tela_Ajuda = New Tela_Ajuda_Gerar_Conta_Paga
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Gera_Conta_Paga, Nothing)
        End If

    End Sub

    Private Sub Tela_Dados_Gerar_Conta_Paga_Cartao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Valor_Cobrado.Focus()

        ' The snapshot is taken only when the controller arrives already validated, which is the
        ' state Voltar restores from.
        If Controlador.Validou_Dados Then
            Copiar_Dados()
        End If

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        Voltar()

    End Sub

    Private Sub Copiar_Dados()

        ' A new controller instance is created on each load, so each snapshot replaces the one
        ' before.
        _Controlador_Aux = New Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao

        _Controlador_Aux.Detalhe_Cli_For.Valor_Salvar = Controlador.Detalhe_Cli_For.Valor_Salvar
        _Controlador_Aux.Detalhe_Cli_For.Valor_Detalhe = Controlador.Detalhe_Cli_For.Valor_Detalhe

        _Controlador_Aux.Detalhe_Plano_Contas3.Valor_Salvar = Controlador.Detalhe_Plano_Contas3.Valor_Salvar
        _Controlador_Aux.Detalhe_Plano_Contas3.Valor_Detalhe = Controlador.Detalhe_Plano_Contas3.Valor_Detalhe

        Transfere_Dados(Controlador, _Controlador_Aux, Nothing, Nothing, False)

    End Sub

    Private Sub B_Lancar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Lancar.Valida_Gravacao

        Confirmar(e)

    End Sub

#End Region

End Class
