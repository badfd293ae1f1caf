Imports JaltaRioControls

''' <summary>
''' Declares no members; all behavior is inherited from JaltaRioTela_Acoplavel.
''' </summary>
Public Class Tela_Transferir_Credito_Cli_For
	Inherits JaltaRioTela_Acoplavel

End Class
