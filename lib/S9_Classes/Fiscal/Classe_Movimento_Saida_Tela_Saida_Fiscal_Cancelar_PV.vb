Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>The fiscal sale read to cancel a pre-sale (PV) with its payments.</summary>
Public Class Classe_Movimento_Saida_Tela_Saida_Fiscal_Cancelar_PV
    Inherits Classe_Movimento_Saida_Tela_Saida_Fiscal

    Public Sub New()
        MyBase.New(Telas_Movimento.Saida_PV)
    End Sub

End Class
