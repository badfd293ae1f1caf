''' <summary>
''' Panel that only keeps a reference to its parent email layout screen.
''' </summary>
Public Class EmailLayoutPanel

   Public Property Tela_Pai As Tela_Configuracao_Layout_Email

End Class
