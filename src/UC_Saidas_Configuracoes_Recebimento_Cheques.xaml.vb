''' <summary>
''' Adds no members of its own, so any behavior of this control comes from its XAML markup.
''' </summary>
Public Class UC_Saidas_Configuracoes_Recebimento_Cheques
End Class
