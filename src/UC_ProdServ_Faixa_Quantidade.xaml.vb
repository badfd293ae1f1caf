Imports S9_Classes

Partial Public Class PriceRangeEditor
    Inherits System.Windows.Controls.UserControl

    Public Property Tela_Pai As Tela_ProdServ

    Private Sub Preco_Faixa_Qtde_Checked_Unchecked() Handles Preco_Faixa_Qtde.Unchecked, Preco_Faixa_Qtde.Checked
        ' Ranges stay locked without the corporate edition, even while the option is ticked.
        Grid_Conteudo.IsEnabled = If(S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate, Preco_Faixa_Qtde.IsChecked, False)
    End Sub


End Class
