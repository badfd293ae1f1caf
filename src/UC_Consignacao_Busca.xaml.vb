' Code-behind for a consignment search panel that lets the user pick a product and a customer or
' supplier, then passes both choices to the parent screen's controller. The product side goes
' through a Detalhe_Prod_Serv, whose Linha_DetalheChanged event copies the chosen line into
' Controlador.Prod_Serv_Busca. The customer or supplier side builds a new Tela_Busca_Simples on
' each lens click; when that search finishes, the selected entity's fields are written into
' Controlador.Detalhe_Cli_For_Busca. Every handler reaches the controller and root screens through
' Tela_Pai, and F11 triggers the parent's proceed action.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes

Public Class ConsignmentSearch
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler follows whichever instance is currently
    ''' assigned, since each lens click replaces it.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Public ReadOnly Property Tela_Pai As DockableScreen3
        Get
            ' The parent is looked up in the visual tree only while the cache is empty; handlers
            ' use the result without a null check, so the panel must already sit inside a
            ' DockableScreen3 when they run.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of DockableScreen3)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property
    Dim _Tela_Pai As DockableScreen3


    Private WithEvents _Detalhe_Prod_Serv_Busca As Detalhe_Prod_Serv

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property Detalhe_Prod_Serv_Busca As Detalhe_Prod_Serv
        Set(value As Detalhe_Prod_Serv)
            _Detalhe_Prod_Serv_Busca = value
            ' Raised so that bindings to this property pick up a replaced instance.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Detalhe_Prod_Serv_Busca"))
        End Set
        Get
            Return _Detalhe_Prod_Serv_Busca
        End Get
    End Property

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Must come after InitializeComponent, because the Produto control it receives is created
        ' there.
        Detalhe_Prod_Serv_Busca = New Detalhe_Prod_Serv(Produto, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", False, True)

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
    End Sub

    '*******************************************************************************************************************************
    '******************************************* CONTROLES DE BUSCA ****************************************************************
    '*******************************************************************************************************************************

    Private Sub Busca_Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Produto.Clicou_Lupa
        Detalhe_Prod_Serv_Busca.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Produtos - Consulta 2", Produto, Produto.Text, Nothing, Nothing)
    End Sub

    Private Sub Busca_Produto_Seta_Cima() Handles Produto.Seta_Cima
        ' The selected line's Tipo string is read as a Tipos_Prod_Serv value: plain items open the
        ' edit search, grade parents open the grid search, and any other type does nothing.
        Select Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Tipos_Prod_Serv, String)(_Detalhe_Prod_Serv_Busca.Linha_Detalhe.Tipo, False)
            Case S9_Ambiente.Enumerador.Tipos_Prod_Serv.Prod_Serv
                _Detalhe_Prod_Serv_Busca.Busca_Edicao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Produto, Nothing, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento)
            Case S9_Ambiente.Enumerador.Tipos_Prod_Serv.Grade_Pai
                _Detalhe_Prod_Serv_Busca.Busca_Grade(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Produto, Nothing, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento)
        End Select
    End Sub

    Private Sub Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente.Clicou_Lupa

        ' Saida operations search customers, and any other direction searches suppliers; the same
        ' test picks the settings key passed to Classe_Cli_For below.
        Dim Rotulo As String = $"{If(Tela_Pai.Controlador.Entrada_Saida = S9_Ambiente.Enumerador.Tipos_Operacao.Saida, "Clientes", "Fornecedores")} - Busca"
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(Rotulo, New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Padrao, New Classe_Cli_For(False, True, If(Tela_Pai.Controlador.Entrada_Saida = S9_Ambiente.Enumerador.Tipos_Operacao.Saida, "Acerto_Consignacao_Saida", "Acerto_Consignacao_Entrada")), Nothing, Nothing, "", Nothing)
        ' Photo searching is switched on only while the full template is shown and off for the
        ' simple and medium ones.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
        ' Keeps the search screen at least as large as this panel.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Cliente, Cliente.Text, New Thickness(50, 60, 50, 60), Cliente, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        ' A cancelled search leaves the controller's current selection untouched.
        If Cancelado Then Exit Sub
        ' All four values are written while Desabilita_Buscas is True and the flag is reset
        ' afterwards, so the assignments happen as one batch with that flag set.
        Tela_Pai.Controlador.Detalhe_Cli_For_Busca.Desabilita_Buscas = True
        Tela_Pai.Controlador.Detalhe_Cli_For_Busca.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador.Detalhe_Cli_For_Busca.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Controlador.Detalhe_Cli_For_Busca.Valor_Detalhe = Entidade_Selecionada.Nome
        Tela_Pai.Controlador.Detalhe_Cli_For_Busca.Valor_Adicional = Entidade_Selecionada.Estado
        Tela_Pai.Controlador.Detalhe_Cli_For_Busca.Desabilita_Buscas = False
    End Sub


    Private Sub UC_Consignacao_Busca_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F11
                ' Marking the key handled stops F11 from also reaching other handlers.
                e.Handled = True
                Tela_Pai.B_Prosseguir_Click()
        End Select

    End Sub

    Private Sub _Detalhe_Prod_Serv_Busca_Linha_DetalheChanged() Handles _Detalhe_Prod_Serv_Busca.Linha_DetalheChanged
        ' Keeps the controller's product selection in step with every change made in the product
        ' detail control.
        Tela_Pai.Controlador.Prod_Serv_Busca = _Detalhe_Prod_Serv_Busca.Linha_Detalhe
    End Sub

End Class
