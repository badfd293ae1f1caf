Imports S9_Ambiente.Enumerador

''' <summary>The exit operations (sales, service orders, transfers).</summary>
Public Class Classe_Operacoes_Movimento_Saida
    Inherits Classe_Operacoes_Movimento

    Public Sub New()
        MyBase.New(Tipos_Operacao.Saida)
    End Sub

End Class
