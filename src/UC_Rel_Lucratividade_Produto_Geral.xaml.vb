' Code-behind for a report filter control where the user picks a branch and a supplier through
' search dialogs and can open a branch help popup. Both lookups go through the parent report
' screen, which is found by walking up the visual tree. The branch search is handed to the
' parent's controller. The supplier search is built here, limited to active suppliers, and on
' confirmation writes the chosen code into the parent controller's supplier detail. The help
' button is shown only in one system variant.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Data.SqlClient
Imports JaltaRio_Classe_Dados
Imports System.Windows.Threading
Imports DocumentFormat.OpenXml.Drawing.Charts
Imports DocumentFormat.OpenXml.Office2010
Imports S9_Telas.Tela_Rel_Lucratividade_Produto

Public Class UC_Rel_Lucratividade_Produto_Geral

    Private _Tela_Pai As Tela_Rel_Lucratividade_Produto
    ''' <summary>
    ''' The parent is looked up lazily on first read and cached. If no ancestor is found, the field
    ''' stays Nothing and the lookup runs again on the next read.
    ''' </summary>
    Public Property Tela_Pai As Tela_Rel_Lucratividade_Produto
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Lucratividade_Produto)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Lucratividade_Produto)
            _Tela_Pai = value
        End Set
    End Property

#Region "Variaveis"

    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

#Region "Text Filial"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa


        ' The branch lookup is delegated to the parent controller's branch detail, with the
        ' current text of Text_Filial passed as the starting search value.
        Tela_Pai.Controlador.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Text_Fornecedor, Nothing, CType(Text_Filial, TextBox).Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, Nothing, Text_Filial, True, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Text Vendedor"

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        ' The save and clear buttons are hidden because this view serves only as the filter panel
        ' of the search dialog.
        Dim UC_Tela_Pesquisa As New CustomerSupplierSearchFilterView

        UC_Tela_Pesquisa.B_Gravar.Visibility = Windows.Visibility.Hidden
        UC_Tela_Pesquisa.B_Limpar.Visibility = Windows.Visibility.Hidden

        ' A fresh search screen is built on every click and replaces the one in the field, so the
        ' handlers below attach to the new instance only.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                  {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                  "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome",
                                                                                  UC_Tela_Pesquisa, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                  Ambiente.Versao_Shop.Sim, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)


        ' Photo search is on only while the complete template is active. Later template changes
        ' are handled here, and the next line applies the same rule to the starting layout.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            ' Clearing first means only the settings below apply: suppliers only, active records
            ' only, three records per page.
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

        ' The dialog is at least as large as this control's current rendered size.
        _Pesquisa_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Cliente.MinWidth = Me.ActualWidth

        ' When the search is confirmed, the selection is cast to Cli_For and its Codigo is written
        ' as the parent's supplier key. When it is cancelled, the key keeps its previous value.
        AddHandler _Pesquisa_Cliente.Terminou_Pesquisa, Sub(Cancelado, Entidade_Selecionada)

                                                            If Not Cancelado Then

                                                                Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo


                                                            End If

                                                        End Sub

        ' The current supplier text is passed as the initial search term, and the dialog opens
        ' with a margin of 10 at the sides and 50 at the top and bottom.
        _Pesquisa_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Me.DatePicker_Data_Inicial, Me.Text_Fornecedor.Text, New Windows.Thickness(10, 50, 10, 50), Me.Text_Fornecedor, False, True, True, True, True)


    End Sub


#End Region

#Region "Ajuda Filial"


    ''' <summary>
    ''' Holds the last help popup so that clicking again while it is open does not create a second
    ''' one.
    ''' </summary>
    Dim Popup_Ajuda_Filial As Ajuda_Filial_Lucratividade_Produto


    Private Sub B_Ajuda_Filial_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Filial.MouseUp

        ' A new popup is created only when none exists yet or the previous one has closed. While a
        ' popup is still open, clicks are ignored.
        If Popup_Ajuda_Filial Is Nothing Then
            Popup_Ajuda_Filial = New Ajuda_Filial_Lucratividade_Produto
            Popup_Ajuda_Filial.Mostrar(Me, B_Ajuda_Filial, Nothing)
        ElseIf Popup_Ajuda_Filial.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Popup_Ajuda_Filial = New Ajuda_Filial_Lucratividade_Produto
            Popup_Ajuda_Filial.Mostrar(Me, B_Ajuda_Filial, Nothing)
        End If
    End Sub

#End Region

#Region "Construtor"


    Public Sub New()

        InitializeComponent()

        ' The help button appears only when the running variant is Versao_Shop.Sim. Otherwise it
        ' is Collapsed and takes no layout space.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Sim Then
            Me.B_Ajuda_Filial.Visibility = Windows.Visibility.Visible
        Else
            Me.B_Ajuda_Filial.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

#End Region

End Class
