Imports System.Windows.Controls
Imports System.Windows
''' <summary>
''' Help popup for the flag that marks a status as completed.
''' </summary>
Public Class Ajuda_OS_Adicionar_Situacao_Concluir_OS
	Inherits JaltaRioControls.JaltaRioPopup

	Public Sub New()
		' Esta chamada é designer.
		InitializeComponent()

		' Adicione qualquer inicialização após a chamada InitializeComponent().
	End Sub
End Class
