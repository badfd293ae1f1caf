' Screen for recording a branch's fiscal configuration, either from a connected fiscal printer
' with its ECF data or as plain registration, depending on the constructor used. Each constructor
' builds a controller that is also the DataContext, so bindings edit its values. B_Ok or F2 asks
' it to save and then raises Gravou_Configuracao with its Parametros; Escape, cancel and back only
' raise events.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports JaltaRioControls
Imports System.Threading.Thread
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Recursos
Imports S9_Classes.Classe_Fiscal_Grava_Config_Filial_Base
Imports S9_DirtyChecker

Public Class UC_Fiscal_Gravar_Config_Filial

	Inherits JaltaRioTela_Acoplavel

	Public Event Gravou_Configuracao(Parametros As Parametros_Fiscal)
	Public Event Cancelou()
	Public Event Voltar()

	''' <summary>
	''' Holds the printer-backed or registration-only implementation chosen by the constructor;
	''' saving and the branch lookup both go through it.
	''' </summary>
	Private _Controlador As Classe_Fiscal_Grava_Config_Filial_Base
	Private WithEvents _DChecker As New DirtyChecker

	Public Sub New(Impressora As IImpressorasFiscais, Dados_ECF As Dados_Resposta_ECF)

		InitializeComponent()

		_Controlador = New Classe_Fiscal_Grava_Config_Filial_Com_Impressora(Impressora, Dados_ECF)

		DataContext = _Controlador

		' With a printer, the state is taken from Dados_ECF.Estado and its field is disabled so
		' the user cannot change it.
		Estado.IsEnabled = False
		_Controlador.Estado = Ex_Enumeradores.Ler_Item(Of Enumerador.Estados, String)(Dados_ECF.Estado, False)

		_DChecker.Container = Tela_Em_Si
		_DChecker.Start()
	End Sub

	Public Sub New()

		InitializeComponent()

		_Controlador = New Classe_Fiscal_Grava_Config_Filial_Somente_Cadastro

		DataContext = _Controlador

		_DChecker.Container = Tela_Em_Si
		_DChecker.Start()
	End Sub

	Private Sub Codigo_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Codigo_Filial.Clicou_Lupa
		_Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Nome_Filial, Nothing, "", Nothing, Nothing, {"Nome", "Codigo", "Ordem"}, "", {"Nome", "Código"}, {120.0, 80.0}, New Thickness, Nothing, False, False, Nothing, Nothing, 0, True, False, True, "")
	End Sub

	Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
		B_Ok.IsEnabled = e.Dirty
	End Sub

	''' <summary>
	''' Also called directly by the F2 key handler, which is why it takes no arguments; it starts
	''' B_Ok_ClickAsync without awaiting it.
	''' </summary>
	Private Sub B_Ok_Click() Handles B_Ok.Click

		B_Ok_ClickAsync()

	End Sub

	Private Async Sub B_Ok_ClickAsync()

		Try
			Await _Controlador.Gravar_Parâmetros
		Catch ex As Exception
			' A missing branch, or a failed save, is shown and the event is not raised.
			Dim Foco As UIElement = B_Ok
			' A blank required field is treated as the branch code, so focus and the error text go
			' to Codigo_Filial; any other error leaves focus on B_Ok.
			If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco Then
				Foco = Codigo_Filial
				Codigo_Filial.Mensagem_Erro = ex.Message
			End If
			S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Foco, Nothing, "", TextAlignment.Center, False, True, False)
			Exit Sub
		End Try

		RaiseEvent Gravou_Configuracao(_Controlador.Parametros)

	End Sub

	Private Sub UC_Fiscal_Rel_Espelho_MFD_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

		' Marked handled up front; Case Else clears it so keys other than F2 and Escape keep
		' routing normally.
		e.Handled = True

		Select Case e.Key

			Case Key.F2
				' F2 saves only while B_Ok is enabled, meaning the DirtyChecker has seen a change.
				If B_Ok.IsEnabled Then B_Ok_Click()

			Case Key.Escape
				B_Cancelar_Click(sender, e)

			Case Else : e.Handled = False

		End Select

	End Sub

	Private Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
		RaiseEvent Cancelou()
	End Sub

	Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
		RaiseEvent Voltar()
	End Sub

	Private Sub UC_Fiscal_Gravar_Config_Filial_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		' The Static flag survives across calls, so focus moves to Codigo_Filial only on the first
		' Loaded, not each time the control is added back to the visual tree.
		Static _isLoaded As Boolean

		If _isLoaded Then Exit Sub
		_isLoaded = True

		Codigo_Filial.Focus()

	End Sub
End Class
