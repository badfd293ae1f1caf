' Code-behind for a dockable WPF screen that collects filters for a product and service catalog
' report. The screen's DataContext is a Classe_Prod_Serv_Catalogo_Relatorio controller, and the
' constructor sets its code type to Linear. Class, subclass, family, group and manufacturer
' lookups hand off to the controller's detail objects. The supplier and product lookups each build
' a generic search screen, and that screen's Terminou_Pesquisa handler copies the chosen record
' into the controller. Ctrl+P prints and Escape closes the screen.
Imports S9_Classe_Dados
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Recursos
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports System.Windows.Threading
Imports System.Windows.Markup
Imports JaltaRio_Funcoes

Partial Public Class Tela_Rel_Prod_Serv_Catalogo
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Implements INotifyPropertyChanged


#Region "Variáveis Locais"

    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Created when the field is initialized, so the controller already exists when the constructor
    ''' binds it as DataContext.
    ''' </summary>
    Public WithEvents _Controlador As Classe_Prod_Serv_Catalogo_Relatorio = New Classe_Prod_Serv_Catalogo_Relatorio

    Private Tempo As Decimal = 100

    Private Tela_Espera As New Espera_Circular

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Propriedades"

#Region "Controlador"

    ''' <summary>
    ''' A new instance is assigned on every product lookup click; because the field is WithEvents,
    ''' the Handles clause on the result handler follows each new instance.
    ''' </summary>
    Private WithEvents _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    ''' <summary>
    ''' The setter only swaps the field. DataContext is assigned once in the constructor, so setting
    ''' a new controller later does not change what the bindings use.
    ''' </summary>
    Public Property Controlador As Classe_Prod_Serv_Catalogo_Relatorio
        Get
            Return _Controlador
        End Get
        Set(ByVal value As Classe_Prod_Serv_Catalogo_Relatorio)
            _Controlador = value
        End Set
    End Property

#End Region

#End Region

#Region "Métodos"

#Region "Construtor"

    Public Sub New()

        MyBase.New()
        InitializeComponent()

        ' This runs after InitializeComponent, so the bindings declared in XAML resolve against
        ' the controller. Tipo_Codigo then starts as Linear.
        Me.DataContext = Controlador

        Controlador.Tipo_Codigo = Relatorios.Tipo_Relatorio_Prod_Serv_Catalogo_Tipo_Codigo.Linear

    End Sub

#End Region

#End Region

#Region "Eventos"

#Region "Teclado"

    Private Sub Tela_Rel_Prod_Serv_Catalogo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled first; each branch that does not use it sets Handled back to
        ' False so the key keeps routing.
        e.Handled = True
        Dim teclaControl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If teclaControl Then
                    ' Ctrl+P calls the print click handler with Nothing arguments, and only while
                    ' the button is enabled. A P without Ctrl passes through so it can be typed.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click(Nothing, Nothing)
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Rel_Prod_Serv_Catalogo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value between calls. Loaded can fire again when the element is
        ' reattached, so the first field is focused only on the first load.
        Static _focusSet As Boolean = False

        If _focusSet Then
            Exit Sub
        End If
        _focusSet = True

        Setar_Foco()

    End Sub

    Private Sub Setar_Foco()

        Text_Prod_Serv.Focus()

    End Sub
#End Region

#Region "Botões de Controle"

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Handling the double click in the preview phase stops it from routing any further through
        ' the control buttons.
        e.Handled = True

    End Sub

#End Region

#Region "Text"

#Region "Classe"

    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa

        Dim Linq_Classe As IQueryable

        ' The lambda keeps only records with Inativo False and Ordem greater than zero. Subclass,
        ' family, group and manufacturer use the same filter through their own detail objects.
        Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca",
                                              Text_Classe, Linq_Classe, Text_Classe.Text,
                                              Function(filter) filter.Inativo = False And filter.Ordem > 0)

    End Sub

#End Region

#Region "SubClasse"

    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa

        Dim Linq_Classe As IQueryable

        Controlador.Detalhe_Subclasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca",
                                                 Text_SubClasse, Linq_Classe, Text_SubClasse.Text,
                                                 Function(Filter) Filter.Inativo = False And Filter.Ordem > 0)

    End Sub

#End Region

#Region "Familia"

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa

        Dim Linq_Classe As IQueryable

        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca",
                                               Text_Familia, Linq_Classe, Text_Familia.Text,
                                               Function(Filter) Filter.Inativo = False And Filter.Ordem > 0)

    End Sub

#End Region

#Region "Grupo"

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa

        Dim Linq_Classe As IQueryable

        Controlador.Detalhe_Grupos.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca",
                                              Text_Grupo, Linq_Classe, Text_Grupo.Text,
                                              Function(Filter) Filter.Inativo = False And Filter.Ordem > 0)

    End Sub

#End Region

#Region "Fabricante"

    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fabricante.Clicou_Lupa

        Dim Linq_Classe As IQueryable

        Controlador.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_Em_Si, "Fabricantes - Busca",
                                                  Text_Fabricante, Linq_Classe, Text_Fabricante.Text,
                                                  Function(Filter) Filter.Inativo = False And Filter.Ordem > 0)

    End Sub

#End Region

#Region "Fornecedor"

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        ' A fresh supplier search is built on every click. It offers three layouts (simple, medium
        ' and full), and its own Classe_Cli_For controller is created with two False flags.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome", New CustomerSupplierSearchFilterView(), Ultimos_Acessados_Titulo:="Últimos Acessados") With {
                .Controlador = New Classe_Cli_For(False, False)
        }

        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' The search is anchored to Text_Fornecedor, seeded with its current text, given 30/25
        ' margins and uses the same chamfer setting as the control buttons. Exibir then shows it.
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Fornecedor, Text_Fornecedor.Text, New Thickness(30, 25, 30, 25), Text_Fornecedor, Mostrar_Chanfro:=Botoes_Controle_Tela.Mostrar_Chanfro)
        _Pesquisa_Fornecedor.Exibir()

    End Sub

    ''' <summary>
    ''' The handler exits on a missing selection before it checks Cancelado, so either case leaves
    ''' the controller untouched.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        If Cancelado Then
            Exit Sub
        End If

        ' The Cli_For_Movimento result is cast to Cli_For, and only its Ordem is stored in
        ' Valor_Salvar.
        With CType(Entidade_Selecionada, Cli_For)
            Controlador.Detalhe_Fornecedor.Valor_Salvar = .Ordem
        End With

    End Sub

#End Region

#Region "Produtos e Serviços"

    Private Sub Text_Prod_Serv_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Prod_Serv.Clicou_Lupa

        ' The product search works the same way with ProdServ templates, plus a filter view and an
        ' extra text filter control.
        _Tela_Busca = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos e Serviços - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "", "", "Nome", New Tela_ProdServ_Busca_Filtro(), Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional(), Ultimos_Acessados_Titulo:="Últimos Acessados") With {
            .Controlador = New Classe_ProdServ(False, False)
        }

        AddHandler _Tela_Busca.Alterou_Template, Sub(send As Object, Nome_Template As String)

                                                     ' Switching to the full layout turns photo search on
                                                     ' and runs the search again. Switching back to
                                                     ' another layout does not turn photos off.
                                                     If Nome_Template = "Busca_Completa_ProdServ" Then
                                                         _Tela_Busca.Controlador.Pesquisar_Fotos = True
                                                         _Tela_Busca.Buscar_Clicou_Lupa()
                                                     End If

                                                 End Sub

        ' The product search is anchored to cboTabela1 with 10-unit margins and seeded with the
        ' current Text_Prod_Serv text.
        _Tela_Busca.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, cboTabela1, Text_Prod_Serv.Text, New Thickness(10, 10, 10, 10), Text_Prod_Serv)

    End Sub

    Private Sub _Pesquisa_Prod_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv) Handles _Tela_Busca.Terminou_Pesquisa

        ' A cancelled search or an empty selection leaves the product detail unchanged.
        If Cancelado Then
            Exit Sub
        End If
        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        ' Desabilita_Buscas is True while Ordem, Codigo and Nome are written to the detail object,
        ' and it is reset to False once all three are set.
        With Controlador.Detalhe_Prod_Serv
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Nome
            .Desabilita_Buscas = False
        End With

    End Sub

#End Region

#End Region

#Region "Grid"

#Region "Separadores"

    Private Sub B_Ajuda_Cod_Barras_Catalogo_Produtos_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Cod_Barras_Catalogo_Produtos.MouseUp

        ' The Static local keeps the popup between clicks. A new popup is created and shown only
        ' when none exists or the last one is closed, so repeated clicks do not stack popups.
        Static _helpPopup As Ajuda_Cod_Barras_Catalogo_Produtos

        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _helpPopup = New Ajuda_Cod_Barras_Catalogo_Produtos

            _helpPopup.Mostrar(Me, Me.B_Ajuda_Cod_Barras_Catalogo_Produtos)

        End If

    End Sub

#End Region

#End Region

#End Region

End Class
