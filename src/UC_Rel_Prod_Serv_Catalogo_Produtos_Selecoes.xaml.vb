' Code-behind for a panel of selection fields on a product catalog report screen, where clicking a
' field's lookup button opens a search and the chosen entry fills that field. The owning report
' screen is located once through the visual tree and then reused for its controller, root window
' and chrome settings. Class, subclass, family, group and manufacturer lookups each go through the
' matching detail object on that controller. Supplier lookup instead builds its own search window
' with an active-suppliers-only filter, and its completion event stores the chosen supplier's
' Ordem on the controller's supplier detail.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Windows
Imports System.Windows.Controls

Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

Public Class UC_Rel_Prod_Serv_Catalogo_Produtos_Selecoes

#Region "Variáveis"
    Private _Tela_Pai As Tela_Rel_Prod_Serv_Catalogo

    Public Property Tela_Pai As Tela_Rel_Prod_Serv_Catalogo
        Get
            ' The owning screen is resolved on first read by searching this control's visual
            ' ancestors and cached; the setter lets a caller assign it directly and skip the
            ' search.
            If Me._Tela_Pai Is Nothing Then Me._Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Prod_Serv_Catalogo)(Me, Nothing)
            Return Me._Tela_Pai
        End Get
        Set(value As Tela_Rel_Prod_Serv_Catalogo)
            Me._Tela_Pai = value
        End Set
    End Property

#End Region

#Region "Detalhes"

#Region "Classe"

    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa

        ' The lambda restricts results to records that are not inactive and have an Ordem above
        ' zero, and the field's current text is passed as the starting search term. The other
        ' detail lookups below follow this same pattern.
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Text_Classe, Nothing, Text_Classe.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Subclasses"

    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa

        ' Same call shape as the class lookup, aimed at the subclass detail and this field.
        Tela_Pai.Controlador.Detalhe_Subclasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Text_SubClasse, Nothing, Text_SubClasse.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Familias"

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Text_Familia, Nothing, Text_Familia.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Grupo"

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa

        Tela_Pai.Controlador.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Text_Grupo, Nothing, Text_Grupo.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Fabricante"

    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fabricante.Clicou_Lupa

        ' Same call shape again, aimed at the manufacturer detail.
        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Text_Fabricante, Nothing, Text_Fabricante.Text, Function(A) A.Inativo = False AndAlso A.Ordem > 0, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

#End Region

#Region "Fornecedor"

#Region "Variáveis"

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on the completion handler follows whichever
    ''' instance was last assigned, including the new one created on each click.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)

#End Region

#Region "Método"

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        With _Pesquisa_Fornecedor

            ' Photo searching is kept on only while the full supplier template is shown, and is
            ' recomputed whenever the user switches template.
            AddHandler .Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

            ' The template handler covers later switches, so the starting layout sets the initial
            ' photo flag here.
            .Controlador.Pesquisar_Fotos = (.Layout_Inicial = "Busca_Completa_CliFor")

            With .Controlador.Controlador_Filtro

                ' The filter is reset, then the supplier type and active status are the only ones
                ' switched on, so the search lists only active suppliers.
                .Limpar_Propriedades()

                .Tipo_Cliente = False
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
                .Tipo_Fornecedor = True
                .Tipo_Funcionario = False
                .Todos_Ativo_Inativo = False
                .Ativo = True

            End With

            ' The window opens on the root screen, anchored to the supplier field, with a margin
            ' of 30 at the sides and 25 at the top and bottom.
            .Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Text_Fornecedor, Text_Fornecedor.Text, New Thickness(30, 25, 30, 25), Text_Fornecedor, False, Tela_Pai.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

            .Exibir(100, 0, Nothing, True)

        End With

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Cancelling, or closing with nothing selected, leaves the supplier value unchanged; otherwise
    ''' the selection is cast to Cli_For and its Ordem becomes the value to save.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        If Entidade_Selecionada IsNot Nothing Then

            If Cancelado Then Exit Sub

            Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

        End If

    End Sub

#End Region

#End Region

#End Region

End Class
