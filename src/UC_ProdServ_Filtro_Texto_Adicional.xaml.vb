' Ties an additional-text search field to the product/service search screen that contains it,
' forwarding the field's magnifier click to that screen's search and binding to the screen's
' controller once the screen is found.
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Public Class UC_ProdServ_Filtro_Texto_Adicional

    Private _Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ, Tela_ProdServ)

    Public Property Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ, Tela_ProdServ)
        Get
            If _Tela_Pai Is Nothing Then
                ' Lookup starts from this control. If nothing is found, the field stays Nothing
                ' and the lookup is retried on the next read.
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ, Tela_ProdServ))(Me, Nothing)
                If _Tela_Pai IsNot Nothing Then
                    ' DataContext is set only here, when the screen is discovered. Assigning
                    ' Tela_Pai through the setter leaves DataContext unchanged.
                    Me.DataContext = _Tela_Pai.Controlador
                End If
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ, Tela_ProdServ))
            _Tela_Pai = value
        End Set
    End Property

    Private Sub Busca_Texto_Adicional_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Texto_Adicional.Clicou_Lupa
        ' Without an enclosing screen, the click is ignored.
        If Tela_Pai Is Nothing Then Exit Sub
        Tela_Pai.Buscar_Clicou_Lupa()


    End Sub


End Class
