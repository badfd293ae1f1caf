Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>The fiscal sale of the counter (market) layout, issued in the fiscal printer as the other fiscal sales.</summary>
Public Class Classe_Movimento_Saida_Tela_Saida_Especial_Fiscal
    Inherits Classe_Movimento_Saida_Tela_Saida_Fiscal

    Public Sub New(Tipo_Tela As Telas_Movimento)
        MyBase.New(Tipo_Tela)
    End Sub

End Class
