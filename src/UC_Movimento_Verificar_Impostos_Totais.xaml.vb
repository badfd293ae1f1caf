' Shows a freight-value help popup when its button is released, opening a new one only if none is
' currently open.
Imports Xceed.Wpf.DataGrid
Imports System.Windows.Controls.Primitives

Public Class UC_Movimento_Verificar_Impostos_Totais

    Private Sub B_Ajuda_Valor_Frete_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Valor_Frete.MouseUp
        ' Static keeps the popup reference between clicks, separately for each control instance.
        Static Ajuda_Valor_Frete As Ajuda_Importar_Xml_Valor_Frete
        ' Clicks while the popup is still open do nothing.
        If Ajuda_Valor_Frete Is Nothing OrElse Ajuda_Valor_Frete.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Valor_Frete = New Ajuda_Importar_Xml_Valor_Frete
            Ajuda_Valor_Frete.Mostrar(Me, B_Ajuda_Valor_Frete, Nothing)
        End If
    End Sub

End Class
