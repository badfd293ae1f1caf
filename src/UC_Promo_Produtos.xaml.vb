' Code-behind for a products panel whose refresh button finds the enclosing
' Tela_ProdServ_Lancar_Promocao in the visual tree and asks it to recalculate promotions.
Imports System.Windows

Public Class UC_Promo_Produtos

#Region "Auxiliares"
    Private ReadOnly Property Tela_Pai As Tela_ProdServ_Lancar_Promocao
        Get
            ' Static keeps the found parent between calls, so the visual-tree search repeats only
            ' until a non-Nothing parent has been cached.
            Static Pai As Tela_ProdServ_Lancar_Promocao
            If Pai Is Nothing Then Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_ProdServ_Lancar_Promocao)(Me, Nothing)
            Return Pai
        End Get
    End Property

#End Region

    Private Sub B_Atualizar_Prod_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar_Prod.Click
        Tela_Pai.Calcular_Promocoes()
    End Sub

    Private Sub B_Lancar_Promocoes_Click(sender As Object, e As RoutedEventArgs) Handles B_Lancar_Promocoes.Click

    End Sub

End Class
