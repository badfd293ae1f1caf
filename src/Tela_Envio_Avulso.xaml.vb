' Docked screen whose DataContext is a Classe_Envio_Avulso controller created along with it. Two
' tabs host user controls that are exposed through typed properties. On its first load the screen
' selects the first available menu entry and passes itself to both user controls as their parent.
' It handles F1 and Escape and lets every other key pass on.
Imports JaltaRioControls

Imports S9_Classes
Imports System.Windows
Imports S9_Utilitarios_Dados
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados

Public Class Tela_Envio_Avulson

	Inherits JaltaRioTela_Acoplavel

#Region "PROPRIEDADES"

	Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
		Get

			Return Enumerador.Tela_Origem_Logs.Envio_Avulso

		End Get
	End Property
	Public Property Controlador As Classe_Envio_Avulso = New Classe_Envio_Avulso
	Public ReadOnly Property UC_Saidas_Vendas As UC_Envio_Avulso_Saidas_Vendas
		Get

			Return CType(Aba_Saidas_Vendas.UserControl, UC_Envio_Avulso_Saidas_Vendas)

		End Get
	End Property
	Public ReadOnly Property UC_Envio_Avulso As UC_Envio_Avulso_Envios_Avulsos
		Get
			Return CType(Aba_Envio_Avulso.UserControl, UC_Envio_Avulso_Envios_Avulsos)
		End Get
	End Property

#End Region

	Public Sub New()

		' Esta chamada é exigida pelo designer.
		InitializeComponent()

		' Bindings in the XAML resolve against this controller instance.
		Me.DataContext = Controlador

	End Sub

	Private Sub Tela_Envio_Avulson_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

		' The event is marked handled up front, and the Case Else branch clears that flag for keys
		' this screen does not handle.
		e.Handled = True

		Select Case e.Key

			Case Key.F1

				Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

			Case Key.Escape

				' Escape closes the screen only while the control buttons are enabled; otherwise
				' the key is still consumed.
				If Botoes_Controle_Tela.IsEnabled Then
					Botoes_Controle_Tela.Fechar()
				End If

			Case Else
				e.Handled = False

		End Select

	End Sub
	Private Sub Tela_Envio_Avulson_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
		' Loaded can fire again when the screen is re-attached to the tree, and this per-instance
		' Static flag keeps the setup below to one run.
		Static jaFoi As Boolean = False

		If jaFoi Then Return
		jaFoi = True

		Slider_Menu.Seleciona_Primeiro_Disponivel()

		UC_Saidas_Vendas.Tela_Pai = Me
		UC_Envio_Avulso.Tela_Pai = Me

	End Sub

End Class
