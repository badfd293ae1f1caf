' A WPF user control for entering a devolução, which does its work through the controller passed
' to its constructor. Lookup buttons open search dialogs that write the chosen supplier, caixa,
' bank account or level-3 account plan into detail objects on that controller. Confirming runs the
' controller's validation and raises Confirmou only if no exception is thrown. A field error is
' shown on the matching control and in a dialog, and cancelling hides the screen before raising
' Cancelou. F2 and Escape map to the two buttons, and Loaded binds to the parent screen and picks
' a default account plan from the controller's Tipo_Acao.
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Excecao
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class DevolucaoDescontadosDepositadosControl
    Inherits UserControl
    Implements INotifyPropertyChanged

#Region "Propriedades de binding"
#Region "Pesquisa Fornecedores_Clientes"
    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler follows the field. Each lupa click
    ''' assigns a new instance, and VB detaches the handler from the old one and attaches it to the
    ''' new one.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
#End Region

#Region "Delegates Eventos"
    ''' <summary>
    ''' Confirmou fires only after Valida_Dados_Devolucao returns normally. Cancelou fires from the
    ''' callback handed to Ocultar_Tela, so its timing depends on that call.
    ''' </summary>
    Public Event Confirmou()
    Public Event Cancelou()

#End Region

    Private _Titulo_Tela As String
    ''' <summary>
    ''' Raises PropertyChanged on every set, even when the value is unchanged.
    ''' </summary>
    Public Property Titulo_Tela As String
        Get
            Return _Titulo_Tela
        End Get
        Set(value As String)
            _Titulo_Tela = value
            Envia_Propriedade_Alterada("Titulo_Tela")
        End Set
    End Property

    Private _Exibir_Contas_Bancarias As Boolean
    ''' <summary>
    ''' Indica se as contas bancarias devem ser exibidas
    ''' </summary>
    Public Property Exibir_Contas_Bancarias() As Boolean
        Get
            Return _Exibir_Contas_Bancarias
        End Get
        Set(value As Boolean)
            _Exibir_Contas_Bancarias = value
            Envia_Propriedade_Alterada("Exibir_Contas_Bancarias")
        End Set
    End Property

    Private _Controlador_Pai As Classe_Financeiro_Contas_Manutencao_Devolucoes_v2
    ''' <summary>
    ''' Assigned once in the constructor. The handlers and Loaded dereference it without a null
    ''' check, so the constructor argument must not be Nothing.
    ''' </summary>
    Public Property Controlador_Pai As Classe_Financeiro_Contas_Manutencao_Devolucoes_v2
        Get
            Return _Controlador_Pai
        End Get
        Protected Set(value As Classe_Financeiro_Contas_Manutencao_Devolucoes_v2)
            _Controlador_Pai = value
            Envia_Propriedade_Alterada("Controlador_Pai")
        End Set
    End Property

    ''' <summary>
    ''' Walks up the visual tree on each access, so it only finds the screen once this control is
    ''' hosted inside a Tela_Financeiro_Minha_Lista_Devolucao. Loaded and every lupa handler depend
    ''' on it.
    ''' </summary>
    Protected ReadOnly Property Tela_Pai As Tela_Financeiro_Minha_Lista_Devolucao
        Get
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_Financeiro_Minha_Lista_Devolucao)(Me)
        End Get
    End Property

#End Region

#Region "New"
    Public Sub New(Controlador As Classe_Financeiro_Contas_Manutencao_Devolucoes_v2)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Controlador_Pai = Controlador

        ' Starts the level-3 account plan from the configured default key. This must come after
        ' Controlador_Pai is set, and Loaded may later overwrite Valor_Salvar depending on
        ' Tipo_Acao.
        Controlador_Pai.Detalhe_Plano_Contas3.Valor_Chave = Controlador_Pai.Configuracoes_Manutencao.Detalhe_Plano_Contas3_RecDesp.Valor_Chave
    End Sub
#End Region

#Region "KeyDown"
    Private Sub UC_Devolucao_Descontados_Depositados_v2_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If TypeOf e.OriginalSource Is UIElement Then
            ' If the key came from inside a Dialogo, the event is left untouched so the dialog
            ' handles its own keys.
            Dim Dlg = Arvore_Visual.Localiza_Visual_Parent(Of Dialogo)(DirectCast(e.OriginalSource, FrameworkElement))
            '...caso o foco esteja em um dialogo, não faço nada
            If Not Dlg Is Nothing Then
                '...não faço nada
            Else
                ' Acts only when the source lies inside an instance of this control.
                Dim UC = Arvore_Visual.Localiza_Visual_Parent(Of DevolucaoDescontadosDepositadosControl)(DirectCast(e.OriginalSource, UIElement))

                If Not UC Is Nothing Then
                    ' Marked handled up front. The Case Else resets it so every other key keeps
                    ' routing normally.
                    e.Handled = True
                    Select Case e.Key
                        Case Key.F2
                            '...confirma
                            If B_Confirmar_Renegociacao.IsEnabled = True Then
                                ' Moving focus to the button first makes an editor bound on
                                ' LostFocus commit its text before validation reads it. The click
                                ' handler takes no arguments, so it can be called directly.
                                B_Confirmar_Renegociacao.Focus()
                                B_Confirmar_Renegociacao_Click()
                            End If
                        Case Key.Escape
                            '...cancelar
                            If B_Cancelar_Renegociacao.IsEnabled = True Then
                                ' Escape follows the same path as the cancel button, including its
                                ' focus change.
                                B_Cancelar_Renegociacao.Focus()
                                B_Cancelar_Renegociacao_Click()
                            End If
                        Case Else
                            '...assinala como não manipulada
                            e.Handled = False
                    End Select

                End If

            End If
        End If

    End Sub
#End Region


    Private Sub B_Confirmar_Renegociacao_Click() Handles B_Confirmar_Renegociacao.Click
        Try
            'Faz as validações
            Controlador_Pai.Valida_Dados_Devolucao()

            RaiseEvent Confirmou()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Stays Nothing when Nome_Campo matches no case, and the dialog then receives Nothing
            ' as its last argument.
            Dim Controle As Object = Nothing

            ' These strings must match exactly what Valida_Dados_Devolucao puts in Nome_Campo. For
            ' example, "Caixa" puts the message on Caixa_Busca and passes that control to the
            ' dialog.
            Select Case ex.Nome_Campo
                Case "Fornecedor"
                    Controle = Cliente_Busca
                    Cliente_Busca.Mensagem_Erro = ex.Message
                Case "Descrição"
                    Controle = TextBox_Historico
                    TextBox_Historico.Mensagem_Erro = ex.Message
                Case "Caixa"
                    Controle = Caixa_Busca
                    Caixa_Busca.Mensagem_Erro = ex.Message
                Case "Data da Devolução"
                    Controle = Data_Devolucao
                    Data_Devolucao.Mensagem_Erro = ex.Message
                Case "Plano de Contas 3"
                    Controle = Plano3_Busca
                    Plano3_Busca.Mensagem_Erro = ex.Message
                Case "Conta Bancária"
                    Controle = Conta_Bancaria_Busca
                    Conta_Bancaria_Busca.Mensagem_Erro = ex.Message
            End Select

            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Padrao, Nothing, Controle)
        Catch ex As Exception
            ' Any other failure shows its message with Cliente_Busca passed to the dialog, and no
            ' field gets an error message.
            Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , Cliente_Busca)
        End Try
    End Sub

    Private Sub B_Cancelar_Renegociacao_Click() Handles B_Cancelar_Renegociacao.Click

        ' Confirmou is not raised on this path, so the host can tell the two outcomes apart.
        Ocultar_Tela(Me, , , True, Sub() RaiseEvent Cancelou())

    End Sub

#Region "Busca Plano Contras 3"
    Private Sub Plano3_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano3_Busca.Clicou_Lupa
        ' Uses the text already typed as the initial search term and Plano3_Busca as the control
        ' that receives the choice.
        Controlador_Pai.Detalhe_Plano_Contas3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Plano3_Busca, Nothing, Plano3_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Cliente"
    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Busca.Clicou_Lupa
        ' A fresh search screen is built on every click, and earlier instances are not reused.
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                                                              {"Busca_Simples_CliFor",
                                                                                                                                               "Busca_Media_CliFor",
                                                                                                                                               "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Padrao, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photo search starts on only when the initial layout is "Busca_Completa_CliFor". After
        ' any template change it is switched on and stays on for this instance.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True


        '...aqui defino se vou desativar ou não a busca de foto
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        '...nessa tela não posso selecionar o 2, pois contém também OUTROS e NENHUM e, portanto, é o mesmo que selecionar clientes e revendedores
        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
            ' Clears earlier filter state before restricting the search to active suppliers, three
            ' records per page.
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

        ' The search screen is never smaller than this control's current rendered size.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        ' Opens the selection, and the result comes back through
        ' _Pesquisa_Fornecedor_Terminou_Pesquisa.
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Em_Si, TextBox_Historico, Cliente_Busca.Text, New Thickness(30, 25, 30, 25), Cliente_Busca, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
    End Sub

    ''' <summary>
    ''' On a cancelled search nothing changes. Otherwise Codigo becomes Valor_Chave, Ordem becomes
    ''' Valor_Salvar and Nome becomes Valor_Detalhe on Detalhe_Cli_For.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        If Cancelado = False Then
            '...modifico as propriedades, para que existam e o foco nao va para o proximo campo
            TryCast(Controlador_Pai, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Desabilita_Buscas = True
            TryCast(Controlador_Pai, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
            TryCast(Controlador_Pai, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
            TryCast(Controlador_Pai, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome
            TryCast(Controlador_Pai, Classe_Financeiro_Contas_v2).Detalhe_Cli_For.Desabilita_Buscas = False
        End If
    End Sub

#End Region

#Region "Caixa - Busca"
    Private Sub Caixa_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa_Busca.Clicou_Lupa
        ' Same pattern as the account plan lookup, but the detail comes from the controller cast
        ' to Classe_Financeiro_Contas_v2.
        TryCast(Controlador_Pai, Classe_Financeiro_Contas_v2).Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Caixas - Busca", Caixa_Busca, Nothing, Caixa_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

#End Region
#Region "Conta Bancária - Busca"
    Private Sub Conta_Bancaria_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Conta_Bancaria_Busca.Clicou_Lupa
        ' Same pattern for bank accounts, with the same runtime type requirement on
        ' Controlador_Pai.
        TryCast(Controlador_Pai, Classe_Financeiro_Contas_v2).Detalhe_Conta_Bancaria.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Contas Bancárias - Busca", Conta_Bancaria_Busca, Nothing, Conta_Bancaria_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "Envia_Propriedade_Modificada"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The name must match the property exactly, or bindings on it will not refresh.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(ByVal Properiedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Properiedade))
    End Sub

#End Region

#Region "Ajuda"

    Private Sub B_Ajuda_Devolucao_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Devolucao.MouseUp
        ' A static local in an instance method lives per control instance. A new popup is made
        ' only when none exists or the last one was closed, so repeated clicks while it is open do
        ' not stack popups.
        Static Ajuda_Devolucao As Ajuda_Devolucao_Cheques
        If Ajuda_Devolucao Is Nothing OrElse Ajuda_Devolucao.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Devolucao = New Ajuda_Devolucao_Cheques()
            Ajuda_Devolucao.Mostrar(Me, B_Ajuda_Devolucao)
        End If
    End Sub

    Private Sub B_Ajuda_Plano_Contas_3_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Plano_Contas_3.MouseUp
        Static Ajuda_Plano_Contas_III As Ajuda_Devolucao_Plano_Contas_III
        ' Same single-popup rule as the devolução help.
        If Ajuda_Plano_Contas_III Is Nothing OrElse Ajuda_Plano_Contas_III.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Plano_Contas_III = New Ajuda_Devolucao_Plano_Contas_III()
            Ajuda_Plano_Contas_III.Mostrar(Me, B_Ajuda_Plano_Contas_3)
        End If
    End Sub

#End Region

    Private Sub UC_Devolucao_Descontados_Depositados_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree. This flag limits the
        ' body to the first time per instance.
        Static isLoading As Boolean = False
        If isLoading Then
            Return
        End If
        isLoading = True

        ' Bindings in this control resolve against the parent screen, not against the control
        ' itself.
        Me.DataContext = Tela_Pai

        If Controlador_Pai.Tipo_Acao = Enumerador.Financeiro.Tipos_De_Conta_Grupo.CHEQUE_RECEBIDO Then
            ' For received cheques the configured cheque default is used. For example, if that
            ' setting is 0, the code falls back to Ler_Codigo(CLIENTES).
            Controlador_Pai.Detalhe_Plano_Contas3.Valor_Salvar = Controlador_Pai.Configuracoes_Manutencao.ORDEM_PLANO_CONTAS3_PADRAO_CHEQUE
            If Controlador_Pai.Detalhe_Plano_Contas3.Valor_Salvar = 0 Then
                Controlador_Pai.Detalhe_Plano_Contas3.Valor_Salvar = Ler_Codigo(Enumerador.Financeiro.Plano_Contas3_Fixos.CLIENTES)
            End If
        ElseIf Controlador_Pai.Tipo_Acao = Enumerador.Financeiro.Tipos_De_Conta_Grupo.Parcelamento Then
            ' For Parcelamento there is no fallback, so a zero setting stays zero. Any other
            ' Tipo_Acao keeps the value set in the constructor.
            Controlador_Pai.Detalhe_Plano_Contas3.Valor_Salvar = Controlador_Pai.Configuracoes_Manutencao.ORDEM_PLANO_CONTAS3_PADRAO_PARCELAMENTO
        End If
    End Sub

End Class
