''' <summary>
''' Os textos-ícone dos cabeçalhos das telas, lidos por x:Static (Fontes_Modelo.X) como conteúdo do
''' ícone de ajuda (estilo Ambiente+Cabecalhos.Fonte_Icone). Fonte_Lote: o ícone de ajuda sobre lotes.
''' </summary>
Public Class Fontes_Modelo

    Public Shared ReadOnly Property Fonte_Lote As String = "?"

End Class
