Imports S9_Ambiente.Enumerador

''' <summary>The entry operations (purchases, returns).</summary>
Public Class Classe_Operacoes_Movimento_Entrada
    Inherits Classe_Operacoes_Movimento

    Public Sub New()
        MyBase.New(Tipos_Operacao.Entrada)
    End Sub

End Class
