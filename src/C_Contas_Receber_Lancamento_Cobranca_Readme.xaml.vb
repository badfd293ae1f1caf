Imports JaltaRioControls

''' <summary>
''' The readme shown over the collection screen; all behavior is inherited from JaltaRioTela_Acoplavel.
''' </summary>
Public Class UC_Contas_Receber_Lancamento_Cobranca_Readme
	Inherits JaltaRioTela_Acoplavel

	Public Sub New(Tela_Raiz As Grid, Tela_Em_Si As Grid)
		InitializeComponent()
	End Sub

End Class
