''' <summary>Where a report is exported to: the file written (Caminho_Arquivo).</summary>
Public Class Exportador

    Public Sub New(Caminho_Arquivo As String)
        Me.Caminho_Arquivo = Caminho_Arquivo
    End Sub

    Public ReadOnly Property Caminho_Arquivo As String

End Class
