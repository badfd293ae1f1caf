Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>The sale of the fiscal NFC-e screen (its document is the NFC-e, not a coupon of the fiscal printer).</summary>
Public Class Classe_Movimento_Saida_Tela_Saida_NFCe_Fiscal
    Inherits Classe_Movimento_Saida_Tela_Saida

    Public Sub New()
        MyBase.New(False, Telas_Movimento.Tela_Saida_NFCe_Fiscal)
    End Sub

End Class
