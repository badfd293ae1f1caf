' Filter panel whose lookup buttons each open a selection search through the parent screen's
' controller. The parent screen is found by walking up the visual tree and cached in Tela_Pai, and
' every handler reads its Controlador, Tela_Raiz and Tela_Em_Si. The boxes form a chain: Classe,
' SubClasse, Grupo, Familia, Pesquisa1, Pesquisa2, Pesquisa3. Each handler passes the box after
' its own, its own text, and itself.
Imports JaltaRio_Funcoes.Arvore_Visual
Imports System.Data.Entity
Imports System.Windows
Imports JaltaRioControls

Partial Public Class UC_Rel_Venda_Entrega_Futura_Filtros
    ''' <summary>
    ''' Cache for the ancestor screen. It stays Nothing until the ancestor is first found or the
    ''' property is set.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Venda_Entrega_Futura
    Public Property Tela_Pai As Tela_Rel_Venda_Entrega_Futura
        Get
            ' The search runs only while the cache is empty. If no such ancestor exists, the
            ' result stays Nothing and the search repeats on the next read. The handlers below
            ' therefore need the control hosted under that screen type, or this property set
            ' beforehand.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of Tela_Rel_Venda_Entrega_Futura)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Rel_Venda_Entrega_Futura)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' The argument after the title is the next box in the chain, here Busca_SubClasse. The box's
    ''' current text seeds the search, and the last argument is the box that raised the click.
    ''' </summary>
    Private Sub Busca_Classe_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Busca_Classe.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Classe.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes - Busca", Busca_SubClasse, Nothing, Busca_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Classe)
    End Sub

    Private Sub Text_SubClasse_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Busca_SubClasse.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_SubClasse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Subclasses - Busca", Busca_Grupo, Nothing, Busca_SubClasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_SubClasse)
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Busca_Grupo.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Grupo.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos - Busca", Busca_Familia, Nothing, Busca_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Grupo)
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Busca_Familia.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Familia.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Famílias - Busca", Text_Pesquisa1, Nothing, Busca_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Busca_Familia)
    End Sub

    Private Sub Text_Pesq1_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' The title comes from the controller's Pesquisa1 label, so a label of "Marca" gives
        ' "Marca - Busca".
        Tela_Pai.Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa1 & " - Busca", Text_Pesquisa2, Nothing, Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Text_Pesquisa1)
    End Sub

    Private Sub Text_Pesq2_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa2 & " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Text_Pesquisa2)
    End Sub

    Private Sub Text_Pesq3_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        ' Pesquisa3 is the last box in the chain, so it passes itself as the next box as well.
        Tela_Pai.Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Tela_Pai.Controlador.Pesquisa3 & " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Text_Pesquisa3)
    End Sub


End Class
