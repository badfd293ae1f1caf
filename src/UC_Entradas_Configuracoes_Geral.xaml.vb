' Shows a help popup when the help button is released, at most one at a time.
Imports S9_ByVal
Imports S9_Visao

Public Class UC_Entradas_Configuracoes_Geral

  Private Sub B_Ajuda_Manter_Desc_Perc_Entradas_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Manter_Desc_Perc_Entradas.MouseUp
    ' Static keeps the popup between clicks, so clicking while it is still open does nothing; a
    ' new one is created only once it has closed.
    Static hum As Ajuda_Manter_Desc_Perc_Entradas
    If hum Is Nothing OrElse hum.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
      hum = New Ajuda_Manter_Desc_Perc_Entradas
      hum.Mostrar(Me, B_Ajuda_Manter_Desc_Perc_Entradas, Nothing)
    End If
  End Sub
End Class
