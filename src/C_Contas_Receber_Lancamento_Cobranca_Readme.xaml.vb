Imports JaltaRioControls

''' <summary>
''' Declares no members; all behavior is inherited from JaltaRioTela_Acoplavel.
''' </summary>
Public Class BankAccountIdentificationScreen
	Inherits JaltaRioTela_Acoplavel

End Class
