' A user control of lookup fields that set the selection criteria for the product and service
' report screen. A magnifier click on a field opens a search dialog for one sub-table through a
' Detalhes_Sub_Tabela object taken from the parent screen's controller, so each choice lands in
' state that the parent screen holds. The supplier field works differently: each click builds a
' new Tela_Busca_Simples, presets its filter to active suppliers, shows it, and on completion
' writes the chosen record's Ordem into the controller's supplier detail. Every handler reaches
' the parent through Tela_Pai, so they only work once the control sits inside a Tela_Rel_Prod_Serv
' visual tree.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente.Ambiente
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Telas.Tela_Rel_Prod_Serv
Imports System.Linq.Expressions
Imports System.Windows.Markup

Public Partial Class UC_Rel_Prod_Serv_Selecoes

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Cache for the parent screen, found by walking up the visual tree on first use.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Prod_Serv

    Public ReadOnly Property Tela_Pai As Tela_Rel_Prod_Serv
        Get
            ' The tree is searched only while the field is Nothing, so a failed search is simply
            ' retried on the next read.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Prod_Serv)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler binds to whichever dialog instance is
    ''' assigned here; each supplier click assigns a new one.
    ''' </summary>
    Dim WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Private Sub IdealSoftTextBox1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa

        ' The detail object belongs to the parent's controller, so the selection made here is
        ' stored where the report reads it.
        Dim Detalhe_Classe As Detalhes_Sub_Tabela(Of Classes) = Tela_Pai.Controlador.Detalhe_ProdServ_Classe
        ' The lambda limits the list to rows not flagged inactive with Ordem above zero, so a row
        ' with Ordem 0 never appears; the field's current text is passed as the starting search
        ' term.
        Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Text_Classe, Nothing, Text_Classe.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub IdealSoftTextBox2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa

        Dim Detalhe_Classe As Detalhes_Sub_Tabela(Of Subclasses) = Tela_Pai.Controlador.Detalhe_ProdServ_SubClasse
        ' Same pattern as the class lookup, pointed at the subclass sub-table and its own text
        ' box.
        Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Text_SubClasse, Nothing, Text_SubClasse.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub IdealSoftTextBox3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa

        Dim Detalhe_Grupo As Detalhes_Sub_Tabela(Of Grupos) = Tela_Pai.Controlador.Detalhe_Grupo
        ' Group lookup with the same active-and-positive-Ordem filter and a 200 by 70 margin.
        Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Text_Grupo, Nothing, Text_Grupo.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub IdealSoftTextBox4_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa

        Dim Detalhe_Familia As Detalhes_Sub_Tabela(Of Familias) = Tela_Pai.Controlador.Detalhe_Familia
        ' Family lookup, identical in shape to the group lookup.
        Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Text_Familia, Nothing, Text_Familia.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub IdealSoftTextBox5_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        ' The three names are the dialog's layout choices; "Busca_Completa_CliFor" is the one that
        ' also drives photo searching below.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                                               {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Added by hand because the template-change handler is not declared with Handles.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, AddressOf Pesquisa_Fornecedor_Alterou_Template

        ' Photos are searched only when the dialog opens in the complete layout;
        ' Pesquisa_Fornecedor_Alterou_Template keeps this flag in step when the user switches
        ' layouts.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        Dim Cfg_im As Classe_Configuracoes_Filtros_Cli_For = _Pesquisa_Fornecedor.Controlador.Controlador_Filtro

        With Cfg_im

            ' Clearing first ensures no filter value from the dialog's defaults survives alongside
            ' the ones set next.
            .Limpar_Propriedades()

            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            ' Only the supplier type is switched on, so the search returns suppliers alone.
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            ' With the all-records option off, Ativo = True restricts the results to active
            ' suppliers.
            .Todos_Ativo_Inativo = False
            .Ativo = True

            .Registros_Pagina = 3

        End With

        Cfg_im = Nothing

        ' The supplier text box is both the selection target and the starting search text,
        ' mirroring the sub-table lookups.
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Fornecedor, Text_Fornecedor.Text, New Thickness(30, 25, 30, 25), Text_Fornecedor, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
        ' The dialog is shown through the opacity helper after Abrir_Selecao has set it up.
        Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, 100, 0, Nothing, True)

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        ' Valor_Salvar changes only when a record came back and the search was not cancelled;
        ' otherwise the previous supplier stays.
        If Not Entidade_Selecionada Is Nothing Then

            If Cancelado Then
                Exit Sub
            End If

            ' The supplier is stored by its Ordem key, not by the displayed name.
            Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem


        End If

    End Sub

    Private Sub IdealSoftTextBox6_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fabricante.Clicou_Lupa

        Dim Detalhe_Fabricante As Detalhes_Sub_Tabela(Of Fabricantes) = Tela_Pai.Controlador.Detalhe_Fabricante
        ' Manufacturer lookup, same filter and margin as the other fixed sub-tables.
        Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Text_Fabricante, Nothing, Text_Fabricante.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub IdealSoftTextBox7_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Descricao_Pesquisa1.Clicou_Lupa

        Dim Detalhe_Pesquisa_1 As Detalhes_Sub_Tabela(Of Pesquisa1) = Tela_Pai.Controlador.Detalhe_Pesquisa_1
        ' The dialog title comes from the controller's Pesquisa1 label, and a default Thickness
        ' gives zero margins, unlike the 200 by 70 used for the fixed sub-tables.
        Detalhe_Pesquisa_1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca", Descricao_Pesquisa1, Nothing, Descricao_Pesquisa1.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub IdealSoftTextBox8_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Descricao_Pesquisa2.Clicou_Lupa

        Dim Detalhe_Pesquisa_2 As Detalhes_Sub_Tabela(Of Pesquisa2) = Tela_Pai.Controlador.Detalhe_Pesquisa_2
        ' Second configurable lookup, titled from the controller's Pesquisa2 label.
        Detalhe_Pesquisa_2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca", Descricao_Pesquisa2, Nothing, Descricao_Pesquisa2.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub IdealSoftTextBox9_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Descricao_Pesquisa3.Clicou_Lupa

        Dim Detalhe_Pesquisa_3 As Detalhes_Sub_Tabela(Of Pesquisa3) = Tela_Pai.Controlador.Detalhe_Pesquisa_3
        ' Third configurable lookup, titled from the controller's Pesquisa3 label.
        Detalhe_Pesquisa_3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca", Descricao_Pesquisa3, Nothing, Descricao_Pesquisa3.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Raised by the supplier dialog when its layout changes; photo searching follows whether the
    ''' new layout is the complete one.
    ''' </summary>
    Private Sub Pesquisa_Fornecedor_Alterou_Template(send As Object, Nome_Template As String)

        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

    End Sub

End Class
