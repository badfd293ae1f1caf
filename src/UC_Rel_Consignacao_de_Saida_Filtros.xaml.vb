' Supplies the filter fields for a consignment report screen and wires each field's magnifier
' click to a lookup on the parent screen's controller. The lookups form a chain: each handler
' opens its own selector, prefilled with the field's current text, and passes the next filter
' field along as the fifth argument, in the order class, subclass, group, family, then the three
' configurable search fields. When the control loads, it hides the configurable search fields that
' the product configuration turns off.
Imports System.Data.Linq.SqlClient
Imports System.Windows
Imports S9_Classe_Dados.Consignacao_Produtos
Imports JaltaRioControls
Imports S9_Ambiente


Imports System.Windows.Threading

Public Class UC_Rel_Consignacao_de_Saida_Filtros


#Region "Variaveis"

    ''' <summary>
    ''' Parent screen that supplies the controller, root screen and hosting screen for every lookup.
    ''' It must be assigned before any magnifier is clicked, because every handler dereferences it
    ''' without a null check.
    ''' </summary>
    Public Tela_Pai As Tela_Rel_Consignacao

#End Region

    ''' <summary>
    ''' Each lookup handler passes the same two screen references and the same trailing arguments.
    ''' Only the title, the next field, the prefill text and the clicked field change, so a new
    ''' filter level can copy this shape.
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classes.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Busca_SubClasse, Nothing, Busca_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Classe, False, False, CType(1, Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_SubClasse.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_SubClasses.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Busca_Grupo, Nothing, Busca_SubClasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_SubClasse, False, False, CType(1, Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupos.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Busca_Familia, Nothing, Busca_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Grupo, False, False, CType(1, Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Familia.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Familias.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Text_Pesquisa1, Nothing, Busca_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Familia, False, False, CType(1, Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' The window title is built from the configured display name of search 1 plus " - Busca".
    ''' Renaming the search in configuration renames the lookup without a code change.
    ''' </summary>
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa_1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_1 + " - Busca", Text_Pesquisa2, Nothing, Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Text_Pesquisa1, False, False, CType(1, Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa_2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_2 + " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Text_Pesquisa2, False, False, CType(1, Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")
    End Sub
    ''' <summary>
    ''' Last link in the chain: this handler passes Text_Pesquisa3 itself as the following field,
    ''' since no later filter field exists.
    ''' </summary>
    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa_3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Ambiente.Configuracao_Produto.PESQUISA_3 + " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Text_Pesquisa3, False, False, CType(1, Ambiente.Estilo_Borda_Fundo_Modulos), Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Runs on each Loaded event. It only collapses elements and never sets them back to visible,
    ''' so a configuration change takes effect when the control is rebuilt.
    ''' </summary>
    Private Sub UC_Rel_Estoque_Selecoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False Then
            Text_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa1.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa1.Visibility = Windows.Visibility.Collapsed
        End If
        If Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False Then
            Text_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa2.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa2.Visibility = Windows.Visibility.Collapsed
        End If
        If Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Text_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Descricao_Pesquisa3.Visibility = Windows.Visibility.Collapsed
            Detalhe_Pesquisa3.Visibility = Windows.Visibility.Collapsed
        End If

        ' The grouping container is collapsed only when all three searches are off. For example,
        ' with only USAR_PESQUISA2 enabled, the group stays visible and shows just the search 2
        ' row.
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False And Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False And Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Grupo_Pesquisas.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

End Class
