Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Partial Public Class BuscaCobrancaAgrupada
#Region "Variáveis"
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
#End Region
End Class
