' Holds the filter fields for the stock-and-sales grid report screen and opens a lookup for each
' one. A magnifier click on a field sends that text box and its current text to the matching
' Detalhe_ object on the parent screen's Controlador. The parent screen is found in the visual
' tree and cached, so every handler needs the control to be hosted inside a
' Tela_Rel_Estoque_Vendas_Grade. On load, the product configuration decides which of the three
' search fields are collapsed.
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes.Funcoes_Gerais

Public Class UC_Rel_Estoque_Vendas_Grade_Selecoes

    ''' <summary>
    ''' Cache for Tela_Pai; it stays Nothing until a lookup finds the parent screen or a value is
    ''' assigned directly.
    ''' </summary>
    Dim _Tela_Pai As Tela_Rel_Estoque_Vendas_Grade

    Public Property Tela_Pai As Tela_Rel_Estoque_Vendas_Grade
        Get
            ' The search runs again on each Get for as long as it returns Nothing. The handlers
            ' below use the result with no null check, so they rely on the control already sitting
            ' inside the parent screen when a magnifier is clicked.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Estoque_Vendas_Grade)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Estoque_Vendas_Grade)
            ' Assigning here skips the visual-tree search; assigning Nothing makes the next Get
            ' search again.
            _Tela_Pai = value
        End Set
    End Property


#Region "Eventos"

    ''' <summary>
    ''' Every magnifier handler follows this pattern: the text box and its current text go to the
    ''' lookup together with the parent's Tela_Raiz and Tela_Em_Si. Only the title and the Detalhe_
    ''' object differ between handlers; all other arguments are the same defaults.
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Me.Text_Classe, Nothing, Me.Text_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Subclasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Me.Text_SubClasse, Nothing, Me.Text_SubClasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fabricante.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Fabricante.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Fabricantes - Busca", Me.Text_Fabricante, Nothing, Me.Text_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Me.Text_Familia, Nothing, Me.Text_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Me.Text_Grupo, Nothing, Me.Text_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Unlike the fixed titles above, the search fields build their title from the controller's
    ''' caption, so a Pesquisa1 caption of "Cor" gives "Cor - Busca".
    ''' </summary>
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca", Me.Text_Pesquisa1, Nothing, Me.Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca", Me.Text_Pesquisa2, Nothing, Me.Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca", Me.Text_Pesquisa3, Nothing, Me.Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' Visibility is only collapsed here and never set back to visible, so a later Loaded event
    ''' gives the same result.
    ''' </summary>
    Private Sub UC_Rel_Varias_Filiais_Selecoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Example: with USAR_PESQUISA1 off, USAR_PESQUISA2 on and USAR_PESQUISA3 off, fields 1 and
        ' 3 are collapsed and Grupo_Pesquisas stays visible, showing only field 2.
        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA1 Then
            Me.Text_Pesquisa1.Visibility = Visibility.Collapsed
            Me.Descricao_Pesquisa1.Visibility = Visibility.Collapsed
            Me.Detalhe_Pesquisa1.Visibility = Visibility.Collapsed
            ' The whole group is collapsed only when search fields 2 and 3 are not used either.
            If Not Ambiente.Configuracao_Produto.USAR_PESQUISA2 AndAlso Not Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then Me.Grupo_Pesquisas.Visibility = Visibility.Collapsed
        End If

        ' Each search field's text box, description and detail are hidden together, so one field's
        ' parts are never left partly visible.
        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA2 Then
            Me.Text_Pesquisa2.Visibility = Visibility.Collapsed
            Me.Descricao_Pesquisa2.Visibility = Visibility.Collapsed
            Me.Detalhe_Pesquisa2.Visibility = Visibility.Collapsed
        End If

        ' Field 3 follows the same rule as field 2; only field 1's block also checks whether the
        ' whole group can be hidden.
        If Not Ambiente.Configuracao_Produto.USAR_PESQUISA3 Then
            Me.Text_Pesquisa3.Visibility = Visibility.Collapsed
            Me.Descricao_Pesquisa3.Visibility = Visibility.Collapsed
            Me.Detalhe_Pesquisa3.Visibility = Visibility.Collapsed

        End If

    End Sub


#End Region


End Class
