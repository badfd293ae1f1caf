' Holds the filter fields for a stock count and forwards each lookup to the parent screen's count
' controller. Each magnifier click calls Selecionar on the matching controller detail. The call
' passes the field's current text, the field itself and the following field, which chains the
' fields as Classe, Subclasse, Grupo_Busca, Familia, Fabricante, Fornecedor, Localizacao,
' Pesquisa1, Pesquisa2, Pesquisa3 and then Incluir_Inativos. Fornecedor is the exception: it
' builds a generic search screen on every click and writes the chosen supplier back into the
' controller's Detalhe_Fornecedor. The stock checkboxes clear each other so conflicting options
' are not left on together, and the description is checked for repeats when it loses focus.
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Markup
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports System.Data.Entity
Imports System.Data.SqlClient


Public Class UC_Contagem_Dados

    ''' <summary>
    ''' Must be assigned before any handler runs, because every handler reads Tela_Pai and its
    ''' Controlador_Contagem without a Nothing check.
    ''' </summary>
    Property Tela_Pai As Tela_Contagem_Estoque


    ''' <summary>
    ''' WithEvents binds Terminou_Pesquisa to whichever instance is currently assigned, so replacing
    ''' the field on each supplier click moves that handler to the new screen.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)



#Region "CLASSE"

    ''' <summary>
    ''' Every Selecionar call in these regions uses the same fixed margins (200, 70, 200, 70) and
    ''' the Movimento border style; only the title, the following field, the text and the field
    ''' itself differ.
    ''' </summary>
    Private Sub Classe_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Classe.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Classe
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Subclasse, Nothing, Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Classe, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "SUBCLASSE"

    Private Sub Subclasse_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Subclasse.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Subclasse
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Grupo_Busca, Nothing, Subclasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Subclasse, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "GRUPO"

    Private Sub Grupo_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Grupo_Busca.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Grupo
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Familia, Nothing, Grupo_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Grupo_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "FAMILIA"

    Private Sub Familia_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Familia.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Familia
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Fabricante, Nothing, Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Familia, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "FABRICANTE"

    Private Sub Fabricante_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Fabricante.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Fabricante
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Fornecedor, Nothing, Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Fabricante, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "PESQUISA1"

    Private Sub Pesquisa1_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Pesquisa1.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Pesquisa1
            ' The title comes from the product configuration label PESQUISA_1 rather than a fixed
            ' string, and the same holds for PESQUISA_2 and PESQUISA_3 below.
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_1 & " - Busca", Pesquisa2, Nothing, Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Pesquisa1, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "PESQUISA2"

    Private Sub Pesquisa2_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Pesquisa2.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Pesquisa2
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_2 & " - Busca", Pesquisa3, Nothing, Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Pesquisa2, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "PESQUISA3"

    Private Sub Pesquisa3_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Pesquisa3.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Pesquisa3
            ' Incluir_Inativos is passed as the following control here, so the lookup chain ends
            ' after Pesquisa3.
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_3 & " - Busca", Incluir_Inativos, Nothing, Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Pesquisa3, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "LOCALIZAÇÃO"

    Private Sub Localizacao_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Localizacao.Clicou_Lupa
        With Tela_Pai.Controlador_Contagem.Detalhe_Localizacao
            ' Localizacao is reached from Fornecedor and hands on to Pesquisa1.
            .Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Localizações - Busca", Pesquisa1, Nothing, Localizacao.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Localizacao, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With
    End Sub

#End Region

#Region "FORNECEDOR"

    Private Sub Fornecedor_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Fornecedor.Clicou_Lupa

        ' A new search screen is created on every click, with three templates whose last,
        ' Busca_Completa_CliFor, is handled in _Pesquisa_Fornecedor_Alterou_Template, and with
        ' Nome as the field searched.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop9, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro

            ' Limits the result list to 3 records per page.
            .Registros_Pagina = 3

            ' Of the six type flags only Tipo_Fornecedor is True, and together with Ativo this
            ' restricts results to active suppliers.
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Ativo = True

            ' Empty city and UF values leave the search without a location restriction.
            .Cidade = String.Empty
            .UF = String.Empty

        End With

        ' Attached by AddHandler because Alterou_Template is not handled through WithEvents; it
        ' must be added after construction, on the instance just created.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, AddressOf _Pesquisa_Fornecedor_Alterou_Template

        ' Uses narrower margins (30, 25, 30, 25) than the other lookups, with Localizacao as the
        ' following field and Fornecedor as the field being filled.
        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Localizacao, Fornecedor.Text, New Thickness(30, 25, 30, 25), Fornecedor, False, True, True, True, True)
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        ' On cancel the supplier detail keeps whatever values it already had.
        If Cancelado Then Exit Sub

        With Tela_Pai.Controlador_Contagem.Detalhe_Fornecedor
            ' The three values are assigned while Desabilita_Buscas is True, and it is set back to
            ' False only after all three are in place.
            .Desabilita_Buscas = True

            ' Entidade_Selecionada is declared as Cli_For_Movimento but read as Cli_For, so the
            ' cast throws InvalidCastException unless the object is a Cli_For. Ordem goes to
            ' Valor_Salvar, Codigo to Valor_Chave and Nome to Valor_Detalhe.
            .Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
            .Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
            .Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome

            .Desabilita_Buscas = False
        End With
    End Sub

    Private Sub _Pesquisa_Fornecedor_Alterou_Template(ByVal send As Object, ByVal Nome_Template As String)
        ' Only switching to the full template turns on photo loading and runs the search again;
        ' the other two templates change nothing here.
        If Nome_Template = "Busca_Completa_CliFor" Then
            _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = True
            _Pesquisa_Fornecedor.Buscar_Clicou_Lupa()
        End If
    End Sub

#End Region

#Region "ESTOQUE"

    ''' <summary>
    ''' Showing only negative stock conflicts with both exclusions, so both are unchecked; setting
    ''' IsChecked to False raises Unchecked, not Checked, so these handlers do not call each other
    ''' in a loop.
    ''' </summary>
    Private Sub Incluir_Somente_Estoque_Negativo_Checked(sender As Object, e As RoutedEventArgs) Handles Incluir_Somente_Estoque_Negativo.Checked
        If Nao_Incluir_Estoque_Negativo.IsChecked Then
            Nao_Incluir_Estoque_Negativo.IsChecked = False
        End If

        If Nao_Incluir_Estoque_Zero.IsChecked Then
            Nao_Incluir_Estoque_Zero.IsChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Excluding negative stock contradicts showing only negative stock, so that option is cleared.
    ''' </summary>
    Private Sub Nao_Incluir_Estoque_Negativo_Checked(sender As Object, e As RoutedEventArgs) Handles Nao_Incluir_Estoque_Negativo.Checked
        If Incluir_Somente_Estoque_Negativo.IsChecked Then
            Incluir_Somente_Estoque_Negativo.IsChecked = False
        End If
    End Sub


    ''' <summary>
    ''' Zero-stock exclusion can coexist with negative exclusion but not with showing only negative
    ''' stock, so only that option is cleared.
    ''' </summary>
    Private Sub Nao_Incluir_Estoque_Zero_Checked(sender As Object, e As RoutedEventArgs) Handles Nao_Incluir_Estoque_Zero.Checked
        If Incluir_Somente_Estoque_Negativo.IsChecked Then
            Incluir_Somente_Estoque_Negativo.IsChecked = False
        End If
    End Sub

#End Region

#Region "Descrição da Contagem"

    Private Sub Descricao_LostFocus(sender As Object, e As RoutedEventArgs) Handles Descricao.LostFocus

        ' The controller decides whether the text repeats another count's description. A repeat
        ' only sets a warning message on the field and does not block leaving it.
        If Tela_Pai.Controlador_Contagem.Busca_Descricao_Repetida(Descricao.Text) Then
            Descricao.Mensagem_Atencao = "A descrição utilizada já foi utilizada em outra contagem."
        End If

    End Sub

#End Region

End Class
