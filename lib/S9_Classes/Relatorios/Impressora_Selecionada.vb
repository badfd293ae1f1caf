''' <summary>The printer chosen in Relatorio.Mostrar_Tela_Selecionar_Impressora ("" when none).</summary>
Public Class Impressora_Selecionada

    Public Property Nome As String

End Class
