''' <summary>
''' Imagens da biblioteca de recursos, pelo caminho de pacote (pack URI) do arquivo em S9_Recursos/Imagens.
''' </summary>
Public Class Imagens

    Private Const Pasta As String = "pack://application:,,,/S9_Recursos;component/Imagens/"

    Private Shared _Sep As Imagem_Recurso

    ''' <summary>Ícone do módulo SAT/SEP (cabeçalho das telas do SAT).</summary>
    Public Shared ReadOnly Property Sep As Imagem_Recurso
        Get
            If _Sep Is Nothing Then _Sep = New Imagem_Recurso(Pasta & "Sep.png")
            Return _Sep
        End Get
    End Property

    ''' <summary>Caminho do ícone de erro (marca de campo com erro).</summary>
    Public Shared ReadOnly Property ic_error_Name As String
        Get
            Return Pasta & "ic_error.png"
        End Get
    End Property

End Class
