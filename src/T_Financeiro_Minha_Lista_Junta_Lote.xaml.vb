Imports S9_Classe_Dados
Imports S9_Classes

''' <summary>
''' These three type arguments must match x:TypeArguments in the XAML part of this class.
''' </summary>
Partial Public Class Tela_Financeiro_Minha_Lista_Junta_Lote
	Inherits Tela_Minha_Lista(Of Financeiro_Contas, IFinanceiro_Contas, Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2)

End Class
