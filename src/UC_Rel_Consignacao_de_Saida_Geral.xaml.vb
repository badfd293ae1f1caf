' Provides the filter fields for a general outgoing consignment report, opening a search screen
' when the magnifier of the branch, customer/supplier, product or manufacturer field is clicked.
' Branch and manufacturer searches are delegated to details owned by the parent screen's
' controller. The customer search is built here as a Tela_Busca_Simples, and its result is written
' into the controller's Detalhe_Cli_For. The product detail is created on first use and reports
' its selected row's Ordem to the controller. Every handler and the Loaded event read Tela_Pai, so
' the owner must assign it before the control is shown.
Imports System.ComponentModel
Imports Xceed.Wpf.DataGrid
Imports S9_Utilitarios_Dados.Extensoes
Imports S9_Classes
Imports S9_Ambiente.Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.Funcoes
Imports S9_Classe_Dados
Imports System.Windows.Interop
Imports System.Windows
Imports System.Drawing
Imports JaltaRioControls

Imports S9_Ambiente
Imports System.Windows.Controls

Partial Public Class ConsignacaoSaidaGeralView
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Supplies Controlador, Tela_Raiz and Tela_Em_Si to every search; it is not set anywhere in
    ''' this class.
    ''' </summary>
    Public Tela_Pai As Tela_Rel_Consignacao

    Private WithEvents _Detalhe_Prod_Serv As Detalhe_Prod_Serv

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public ReadOnly Property Detalhe_Prod_Serv As Detalhe_Prod_Serv
        Get
            ' Created lazily on first access; assigning the WithEvents field also attaches the
            ' Linha_DetalheChanged handler to the new instance.
            If _Detalhe_Prod_Serv Is Nothing Then _Detalhe_Prod_Serv = New Detalhe_Prod_Serv(Busca_Produto, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", True, False)
            Return _Detalhe_Prod_Serv
        End Get
    End Property


    ''' <summary>
    ''' Replaced on each customer magnifier click; because the field is WithEvents, the
    ''' Terminou_Pesquisa handler follows each new instance.
    ''' </summary>
    Protected WithEvents _Tela_Busca_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)


#Region "Busca_Filial"


    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        Me.Tela_Pai.Controlador.Detalhe_Filiais.Selecionar(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Filiais - Busca", Busca_Cliente, Nothing, Busca_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Busca_Filial, False, False, Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub


#End Region

    Private Sub Busca_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Cliente.Clicou_Lupa

        Dim Parametro_Busca_Simples As String = "Clientes - Busca"

        ' Searches suppliers when the controller's operation type is Entrada; every other type
        ' keeps the clients title.
        If Tela_Pai.Controlador.Entrada_Saida = Enumerador.Tipos_Operacao.Entrada Then Parametro_Busca_Simples = "Fornecedores - Busca"

        Dim Formulario_Busca As New CustomerSupplierSearchFilterView
        Formulario_Busca.B_Gravar.Visibility = Visibility.Hidden
        Formulario_Busca.B_Limpar.Visibility = Visibility.Hidden

        _Tela_Busca_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(Parametro_Busca_Simples, {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", Formulario_Busca,,,,,, "", "Últimos Acessados",, True,, False, Versao_Shop.Pdv, New Classe_Cli_For(True), , , "",)

        ' Photo lookup is enabled only while the complete layout is active. The event covers later
        ' layout changes, so the initial layout is checked separately below.
        AddHandler _Tela_Busca_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                             _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                         End Sub

        With _Tela_Busca_Cliente

            .Controlador.Pesquisar_Fotos = (.Layout_Inicial = "Busca_Completa_CliFor")

            .Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(True, "Cli_For")

            ' Resets the filter, then admits only client and supplier types, active records, and
            ' three records per page.
            With .Controlador.Controlador_Filtro
                .Limpar_Propriedades()
                .Tipo_Cliente = True
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
                .Tipo_Fornecedor = True
                .Tipo_Funcionario = False
                .Todos_Ativo_Inativo = True
                .Registros_Pagina = 3
                .Ativo = True
            End With

            ' The search opens with the field's current text and closes by returning its result
            ' through Terminou_Pesquisa.
            .Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Produto, Busca_Cliente.Text, New Thickness(10, 50, 10, 50), Busca_Cliente)

        End With

    End Sub

    Private Sub _Tela_Busca_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Tela_Busca_Cliente.Terminou_Pesquisa

        ' Desabilita_Buscas stays True only while the three values below are written.
        Me.Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = True

        ' On cancel the key and saved value become 0 and the text becomes empty; otherwise they
        ' take the entity's Codigo, Nome and Ordem.
        If Cancelado Then
            Me.Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave = 0
            Me.Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Detalhe = ""
            Me.Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = 0
        Else
            Me.Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            Me.Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
            Me.Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        End If

        Me.Tela_Pai.Controlador.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub

#Region "Busca Produto"

    Private Sub _Detalhe_Prod_Serv_Linha_DetalheChanged() Handles _Detalhe_Prod_Serv.Linha_DetalheChanged
        ' Keeps the controller's product filter in step with the row the detail currently holds.
        Me.Tela_Pai.Controlador.Ordem_Prod_Serv = _Detalhe_Prod_Serv.Linha_Detalhe.Ordem
    End Sub

    Private Sub Busca_Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Produto.Clicou_Lupa

        ' Goes through the property rather than the field, so the detail is created before
        ' Selecionar runs.
        Detalhe_Prod_Serv.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Produtos - Busca", Busca_Fabricante, Busca_Produto.Text, New Thickness(10, 50, 10, 50), Busca_Produto)

    End Sub

#End Region

#Region "Busca Fabricante"

    Private Sub Busca_Fabricante_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Fabricante.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Fabricantes.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Informa_Seq, Nothing, Busca_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Busca_Fabricante, False, False, Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub

#End Region


    Private Sub UC_Rel_Consignacao_de_Saida_Geral_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static locals in an instance method persist per instance, so only the first Loaded event
        ' sets the label; later Loaded events exit at once.
        Static Monitora_Repeticao As Boolean = False

        If Monitora_Repeticao Then Exit Sub

        Monitora_Repeticao = True

        ' Uses the same Entrada test as the customer search, so the label matches that search's
        ' title.
        If Tela_Pai.Controlador.Entrada_Saida = Enumerador.Tipos_Operacao.Entrada Then

            Label_Cliente_Fornece.Text = "Fornecedor"

        Else

            Label_Cliente_Fornece.Text = "Cliente"

        End If


    End Sub


End Class
