Imports System.Windows.Controls
Imports System.Windows
''' <summary>
''' Help popup saying the detail texts print on orders and invoices.
''' </summary>
Public Class Ajuda_Config_Gerais_Campos_Detalhes
	Inherits JaltaRioControls.JaltaRioPopup

	Public Sub New()
		' Esta chamada é designer.
		InitializeComponent()

		' Adicione qualquer inicialização após a chamada InitializeComponent().
	End Sub



End Class
