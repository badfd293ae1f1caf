' A WPF user control that gathers the fields of a custody discount, checks them through the
' controller it is given, and tells its host the outcome through the Confirmou and Cancelou
' events. The constructor stores the controller and applies any caption overrides. On its first
' load the control binds its DataContext to the enclosing parent screen and presets the level-3
' plan from configuration according to Tipo_Acao. Lookup buttons open selection screens whose
' choice is written back into the controller's detail objects, and a simulator panel can compute
' discounts whose total is copied into the fee value. When validation fails, the offending field
' is marked with the error message and passed as the focus target to the warning dialog.
Imports S9_Classes
Imports System.Data.Entity
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Classe_Dados

Partial Public Class CustodyDiscountControl
    Implements INotifyPropertyChanged

#Region "Propriedades da Classe"


    ''' <summary>
    ''' Tracks whether the "Minha Lista" panel is shown; B_Minha_Lista_Click flips it and picks the
    ''' matching storyboard from it.
    ''' </summary>
    Dim _Menu_Aberto As Boolean = False

    ''' <summary>
    ''' Set once from the constructor argument, which defaults to True; the setter raises
    ''' PropertyChanged so bindings on this name refresh.
    ''' </summary>
    Public Property Mostrar_Simulador As Boolean
        Get
            Return _Mostrar_Simulador
        End Get
        Set(value As Boolean)
            _Mostrar_Simulador = value
            Envia_Propriedade_Alterada("Mostrar_Simulador")
        End Set
    End Property
    Dim _Mostrar_Simulador As Boolean

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Confirmou is raised only after Validar_Dados passes and the hide animation calls back;
    ''' Cancelou is raised at once by the cancel button or Escape.
    ''' </summary>
    Public Event Confirmou()
    Public Event Cancelou()

#End Region

#Region "Tela Pai"


    Dim _Tela_Pai As Tela_Financeiro_Minha_Lista_Manutencao
    ''' <summary>
    ''' Found on first read by walking up the visual tree and then cached. While the result is
    ''' Nothing it is not cached, so each later read searches again. Loaded, the lookups and the
    ''' dialogs all use Tela_Raiz from it, so the control must sit inside that screen.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Financeiro_Minha_Lista_Manutencao
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Financeiro_Minha_Lista_Manutencao)(Me, Nothing)
            End If
            Return _Tela_Pai

        End Get
    End Property
#End Region

    Dim _Controlador As Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2
    ''' <summary>
    ''' Handlers below cast this to Classe_Financeiro_Contas_v2 and
    ''' Classe_Financeiro_Contas_Manutencao_v2, so the instance passed in must also be of those
    ''' types or the casts throw InvalidCastException.
    ''' </summary>
    Public Property Controlador As Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2)
            _Controlador = value
            Envia_Propriedade_Alterada("Controlador")
        End Set
    End Property


#Region "Buscas"
    ''' <summary>
    ''' WithEvents lets the Handles clause on Terminou_Pesquisa follow whichever instance is stored
    ''' here; each lupa click replaces it with a fresh search screen.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
#End Region

#Region "New"


    Public Sub New(ByVal Controlador_Pai As Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2, Optional ByVal Titulo_Contas As String = "", Optional Nome_Contas As String = "", Optional Nome_Tarifas As String = "", Optional Nome_Valor_Final As String = "", Optional Mostrar_Simulador As Boolean = True)

        ' Esta chamada é necessária pelo designer.
        InitializeComponent()
        Controlador = Controlador_Pai
        ' Runs after InitializeComponent because Inicializacao writes into the named XAML
        ' elements, which do not exist before that call.
        Inicializacao(Titulo_Contas, Nome_Contas, Nome_Tarifas, Nome_Valor_Final, Mostrar_Simulador)

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    ''' <summary>
    ''' A caption is replaced only when its argument is non-empty, so the "" defaults keep the text
    ''' defined in XAML. Me. separates the property and the elements from the parameters of the same
    ''' names.
    ''' </summary>
    Private Sub Inicializacao(ByVal Titulo_Contas As String, ByVal Nome_Contas As String, ByVal Nome_Tarifas As String, ByVal Nome_Valor_Final As String, ByVal Mostrar_Simulador As Boolean)
        Me.Mostrar_Simulador = Mostrar_Simulador
        If Titulo_Contas <> "" Then
            Me.Titulo_Contas.Text = Titulo_Contas
        End If
        If Nome_Contas <> "" Then
            Me.Nome_Contas.Text = Nome_Contas
        End If
        If Nome_Tarifas <> "" Then
            Me.Nome_Tarifas.Text = Nome_Tarifas
        End If
        If Nome_Valor_Final <> "" Then
            Me.Nome_Valor_Final.Text = Nome_Valor_Final
        End If
    End Sub

#End Region

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Sub Envia_Propriedade_Alterada(ByVal Propridade As String)

        ' The name is a plain string, so a misspelled name raises the event but no binding
        ' refreshes.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propridade))

    End Sub

    Private Sub Desconto_Cheque_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Desconto_Valor_Cheque.PreviewTextInput, Desconto_Percentual_Cheque.PreviewTextInput, Valor_Total_Descontado.PreviewTextInput

    End Sub


    ''' <summary>
    ''' Clicks toggle the panel: an odd click shows it and an even click hides it. Tag holds the
    ''' opposite of the open state, False while open. Usar_Resultado_Click also calls this, so it
    ''' closes the panel only when the panel is open.
    ''' </summary>
    Public Sub B_Minha_Lista_Click() Handles B_Minha_Lista.Click

        Dim Minha_Lista As New Storyboard

        B_Minha_Lista.Focus()

        If _Menu_Aberto = False Then

            _Menu_Aberto = True
            ' FindResource replaces the Storyboard created above and throws if the resource key
            ' cannot be found.
            Minha_Lista = FindResource("Mostra_Minha_Lista")
            B_Minha_Lista.Tag = False

        Else
            Minha_Lista = FindResource("Esconde_Minha_Lista")
            _Menu_Aberto = False
            B_Minha_Lista.Tag = True
        End If
        Minha_Lista.Begin()
        Envia_Propriedade_Alterada("Titulo_Acao")
    End Sub


#Region "Botões"

    Private Sub B_Cancelar_Renegociacao_Click() Handles B_Cancelar_Renegociacao.Click

            RaiseEvent Cancelou()

    End Sub

    Private Sub B_Confirmar_Renegociacao_Click() Handles B_Confirmar_Renegociacao.Click
        ' Focus target for the dialog; it stays on the confirm button unless a field below claims
        ' the error.
        Dim Foco As Control = B_Confirmar_Renegociacao
        Try

            ' Validar_Dados reports problems by throwing; the catch blocks turn the field name
            ' carried by the exception into a marked control.
            Controlador.Validar_Dados()

            ' Confirmou is raised from the completion callback of Ocultar_Tela, so the host hears
            ' it only after the hide animation has finished.
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                RaiseEvent Confirmou()
                                                            End Sub)


        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' These strings must match the names thrown by Validar_Dados exactly. An unmatched
            ' name marks no field and leaves focus on the confirm button, but the dialog still
            ' shows.
            Select Case ex.Nome_Campo
                Case "Plano 3"
                    Plano3_Busca.Mensagem_Erro = ex.Message
                    Foco = Plano3_Busca
                Case "Descrição"
                    TextBox_Historico.Mensagem_Erro = ex.Message
                    Foco = TextBox_Historico
                Case "Fornecedor"
                    Cliente_Busca.Mensagem_Erro = ex.Message
                    Foco = Cliente_Busca
                Case "Data de Custódia"
                    Data_Troca.Mensagem_Erro = ex.Message
                    Foco = Data_Troca
                Case "Percentual da Taxa"
                    Desconto_Percentual_Cheque.Mensagem_Erro = ex.Message
                    Foco = Desconto_Percentual_Cheque
                Case "Caixa"
                    Caixa_Busca.Mensagem_Erro = ex.Message
                    Foco = Caixa_Busca
                Case "Conta Bancária"
                    Conta_Bancaria_Busca.Mensagem_Erro = ex.Message
                    Foco = Conta_Bancaria_Busca
            End Select
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Grid_Tela_Em_Si_Renegociacao, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Foco)

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' "Desconto" and "Taxa" both point at the percentage field.
            Select Case ex.Nome_Campo
                Case "Desconto"
                    Desconto_Percentual_Cheque.Mensagem_Erro = ex.Message
                    Foco = Desconto_Percentual_Cheque
                Case "Taxa"
                    Desconto_Percentual_Cheque.Mensagem_Erro = ex.Message
                    Foco = Desconto_Percentual_Cheque
            End Select


            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Grid_Tela_Em_Si_Renegociacao, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Foco)

        Catch ex As Exception
            ' Any other exception shows only its message; no field is marked.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Grid_Tela_Em_Si_Renegociacao, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Foco)

        End Try

    End Sub

#End Region

#Region "Buscas"

    Private Sub Plano3_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano3_Busca.Clicou_Lupa
        ' The text already typed in the field is passed on as the starting search value.
        Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Plano3_Busca, Nothing, Plano3_Busca.Text,,,,,,, New Thickness(200, 70, 200, 70))
    End Sub
    Private Sub Caixa_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa_Busca.Clicou_Lupa
        CType(Controlador, Classe_Financeiro_Contas_v2).Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Caixas - Busca", Caixa_Busca, Nothing, Caixa_Busca.Text,,,,,,, New Thickness(200, 70, 200, 70))
    End Sub
#Region "Cliente Fornecedor"

    Private Sub Cliente_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' A new search screen is built on every click with three layouts, and "Nome" is passed as
        ' its field argument.
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, , , Nothing, , "Últimos Acessados",, True,,, Ambiente.Versao_Shop.Suite_9, New Classe_Cli_For(False, False))
        ' Whenever the template changes, photo search is switched on through UiCallback, whatever
        ' layout was chosen.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub()
                                                                      Dim Atualizar As New UiCallback(Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True)
                                                                      Atualizar.Invoke()
                                                                  End Sub
        ' At open, photos are searched only when the starting layout is "Busca_Completa_CliFor".
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
        ' Filters are cleared first, then limited to active suppliers only, with 3 records per
        ' page.
        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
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
        ' The search window is at least as large as this control is at the moment of the click.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Cliente_Busca, Cliente_Busca.Text, New Thickness(30, 25, 30, 25), Cliente_Busca, , Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro)

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        ' A cancelled search leaves the current supplier unchanged.
        If Cancelado Then
            Exit Sub
        End If

        ' Desabilita_Buscas is True for the span of the three writes: Codigo goes to Valor_Chave,
        ' Ordem to Valor_Salvar and Nome to Valor_Detalhe, all read from the entity cast to
        ' Cli_For.
        CType(Controlador, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Desabilita_Buscas = True
        CType(Controlador, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
        CType(Controlador, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
        CType(Controlador, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
        CType(Controlador, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub
#End Region

#End Region

    Private Sub Simular_Click(sender As Object, e As RoutedEventArgs) Handles Simular.Click
        ' The simulator takes Data_Quitacao as its exchange date before Recalcular(True) runs.
        CType(Controlador, Classe_Financeiro_Contas_Manutencao_v2).Simulador.Data_Troca = CType(Controlador, Classe_Financeiro_Contas_Manutencao_v2).Data_Quitacao
        CType(Controlador, Classe_Financeiro_Contas_Manutencao_v2).Simulador.Recalcular(True)
    End Sub

    Private Sub Refazer_Click(sender As Object, e As RoutedEventArgs) Handles Refazer.Click
        ' Only clears the Calculado flag; no simulated values are reset here.
        CType(Controlador, Classe_Financeiro_Contas_Manutencao_v2).Simulador.Calculado = False
    End Sub

    Private Sub Usar_Resultado_Click(sender As Object, e As RoutedEventArgs) Handles Usar_Resultado.Click
        ' Reads from Tela_Pai.Controlador_Dados rather than Controlador. FormatNumber rounds to
        ' two decimals, so a total of 12.3456 is written as "12.35"; the panel is then toggled
        ' shut.
        Me.Tela_Pai.Controlador_Dados.Valor_Taxa_Reais = FormatNumber(Me.Tela_Pai.Controlador_Dados.Simulador.Valor_Total_Descontos, 2)
        B_Minha_Lista_Click()
    End Sub

#Region "Subs Xaml Finais"

    Private Sub UC_Desconto_Custodia_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front. Only F2 and Escape pressed without Ctrl or Alt stay handled,
        ' and every other key is reset to unhandled so it keeps routing.
        e.Handled = True

        'dados para o controle do atalho
        Dim Tecla_Alt As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim Tecla_Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        ' While Alt is held WPF reports Key.System, and SystemKey carries the real key.
        Dim Tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        If Not Tecla_Control And Not Tecla_Alt Then
            Select Case Tecla
                Case Key.F2
                    ' Shortcuts respect IsEnabled. Focus moves first, so a text box bound with the
                    ' default LostFocus trigger can push its value before validation.
                    If B_Confirmar_Renegociacao.IsEnabled Then
                        B_Confirmar_Renegociacao.Focus()
                        B_Confirmar_Renegociacao_Click()
                    End If
                Case Key.Escape
                    If B_Cancelar_Renegociacao.IsEnabled Then
                        B_Cancelar_Renegociacao.Focus()
                        B_Cancelar_Renegociacao_Click()
                    End If

                Case Else
                    e.Handled = False

            End Select

        Else
            e.Handled = False
        End If
    End Sub

    Private Sub UC_Desconto_Custodia_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance. The body therefore runs once
        ' per control, even when Loaded fires again after the control is re-added to the tree.
        Static Ultima_Execucao As Boolean = False
        If Ultima_Execucao Then
            Exit Sub
        End If
        Ultima_Execucao = True

        ' XAML bindings resolve against the parent screen, not against Controlador.
        Me.DataContext = Tela_Pai

        ' Only Tipo_Acao 8 and 2 preset a default plan (the CHEQUE and PARCELAMENTO settings); any
        ' other value leaves Valor_Salvar as it was.
        If Controlador.Tipo_Acao = 8 Then
            Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Salvar = CType(Controlador, Classe_Financeiro_Contas_Manutencao_v2).Configuracoes_Manutencao.ORDEM_PLANO_CONTAS3_PADRAO_CHEQUE
        ElseIf Controlador.Tipo_Acao = 2 Then
            Controlador.Detalhe_Plano_Contas3_Conta_Pagar.Valor_Salvar = CType(Controlador, Classe_Financeiro_Contas_Manutencao_v2).Configuracoes_Manutencao.ORDEM_PLANO_CONTAS3_PADRAO_PARCELAMENTO
        End If

        ' Puts keyboard focus on the next focusable element once loading is done.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub
#End Region

#Region "Ajudas"
    ''' <summary>
    ''' A popup is created only when none exists or the last one is Fechado, so repeated clicks
    ''' while it is open do not stack copies; the two handlers below follow the same rule.
    ''' </summary>
    Dim Popup_Ajuda_Desconto_Conta_1 As Ajuda_Desconto_Custodia_Apenas_Cheques
    Private Sub B_Ajuda_Desconto_Custodia_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Desconto_Custodia.MouseUp
        If Popup_Ajuda_Desconto_Conta_1 Is Nothing OrElse
            Popup_Ajuda_Desconto_Conta_1.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Desconto_Conta_1 = New Ajuda_Desconto_Custodia_Apenas_Cheques

            Popup_Ajuda_Desconto_Conta_1.Mostrar(Me, B_Ajuda_Desconto_Custodia)
        End If
    End Sub

    Dim Popup_Ajuda_Desconto_Conta As Ajuda_Desconto_Custodia_Desconto
    Private Sub B_Ajuda_Desconto_Cheques_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Desconto_Cheques.MouseUp
        If Popup_Ajuda_Desconto_Conta Is Nothing OrElse
            Popup_Ajuda_Desconto_Conta.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Desconto_Conta = New Ajuda_Desconto_Custodia_Desconto

            Popup_Ajuda_Desconto_Conta.Mostrar(Me, B_Ajuda_Desconto_Cheques)
        End If
    End Sub
    Dim Popup_Ajuda_Historico As Ajuda_Desconto_Custodia_Descricao
    Private Sub B_Ajuda_Historico_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Historico.MouseUp
        If Popup_Ajuda_Historico Is Nothing OrElse
            Popup_Ajuda_Historico.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Historico = New Ajuda_Desconto_Custodia_Descricao

            Popup_Ajuda_Historico.Mostrar(Me, B_Ajuda_Historico)
        End If
    End Sub
#End Region

    Private Sub Conta_Bancaria_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Conta_Bancaria_Busca.Clicou_Lupa
        ' Unlike the Caixa lookup, this uses Tela_Pai.Controlador_Dados and hosts the selection
        ' over Grid_Tela_Em_Si_Renegociacao instead of Tela_Em_Si.
        CType(Tela_Pai.Controlador_Dados, Classe_Financeiro_Contas_v2).Detalhe_Conta_Bancaria.Selecionar(Tela_Pai.Tela_Raiz, Grid_Tela_Em_Si_Renegociacao, "Contas Bancárias - Busca", Conta_Bancaria_Busca, Nothing, Conta_Bancaria_Busca.Text,,,,,,, New Thickness(200, 70, 200, 70))
    End Sub

End Class
