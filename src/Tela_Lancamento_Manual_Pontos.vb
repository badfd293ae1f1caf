' Manual points entry as a dockable screen whose view model comes from the DataContext. F2 and F5
' run the view model's save and clear commands, but only when each command allows it. Escape
' closes the screen while the control buttons are enabled. On the first load, a change checker
' over Conteudo starts and sets whether the save button is enabled. Ocorreu_Erro turns a
' validation exception's field name into the control to mark and focus.
Imports JaltaRioControls
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Classes.ViewModel.Tela_Lancamento_Manual_Pontos
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports System.Windows.Input

Partial Public Class Tela_Lancamento_Manual_Pontos
	Inherits JaltaRioTela_Acoplavel

	Public Sub New()

		' Setting the WithEvents field connects DirtyChanged to this instance before Loaded uses
		' the checker.
		DChecker = New S9_DirtyChecker.DirtyChecker
		InitializeComponent()
	End Sub

	Private ReadOnly Property ViewModel As Tela_Lancamento_Manual_PontosViewModel
		Get
			' DataContext is converted implicitly, so a context of another type fails here, and
			' Nothing is returned as Nothing.
			Return DataContext
		End Get
	End Property

	Protected WithEvents DChecker As S9_DirtyChecker.DirtyChecker

	Private Sub Tela_Recebimento_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
		e.Handled = True

		Select Case e.Key
			Case Key.F1
				Arquivos_Ajuda.Abrir_Ajuda(Enumerador.Tela_Origem_Logs.Tela_Lancamento_Manual_Pontos)
			Case Key.F2
				' Checking Pode_Executar makes the shortcut keys obey the same rule as the
				' command's own enabled state.
				If ViewModel.Gravar_AlteracoesCommand.Pode_Executar Then
					ViewModel.Gravar_AlteracoesCommand.Execute(Nothing)
				End If
			Case Key.F5
				If ViewModel.Limpar_TelaCommand.Pode_Executar Then
					ViewModel.Limpar_TelaCommand.Execute(Nothing)
				End If
			Case Key.Escape
				If Botoes_Controle_Tela.IsEnabled Then
					Fechar(False)
				End If
			Case Else
				e.Handled = False
		End Select
	End Sub

#Region "DirtyChecker"

	''' <summary>
	''' This per-instance flag stops a repeated Loaded event from restarting the checker and moving
	''' focus again.
	''' </summary>
	Private _Carregada As Boolean

	''' <summary>On the first load the change checker starts over the entry's fields and the customer gets the focus.</summary>
	Private Sub Tela_Lancamento_Manual_Pontos_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		If _Carregada Then Exit Sub
		_Carregada = True
		DChecker.Container = Conteudo
		DChecker.Start()
		Text_Cliente.Focus()
	End Sub

	Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged
		B_Gravar.IsEnabled = e.Dirty
	End Sub

#End Region

#Region "Erro ViewModel"

	Private Sub Ocorreu_Erro(ex As System.Exception)
		' A required or wrong field is marked and gets the focus; any other failure is shown on the save button.
		Dim Controle_Foco As Object = B_Gravar
		Dim Campo As String = ""
		If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco Then Campo = CType(ex, S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco).Nome_Campo
		If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Incorreto Then Campo = CType(ex, S9_Excecao.Excecoes.Validacao.Campo_Incorreto).Nome_Campo
		Select Case Campo
			Case "Filial" : Controle_Foco = Text_Filial
			' The customer case is matched against the enum's name as read by Ler_Nome, not
			' against a fixed text.
			Case JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Enumerador.Tipos_Cliente.Cliente) : Controle_Foco = Text_Cliente
			Case "Descrição" : Controle_Foco = Text_Descricao
			Case "Tipo" : Controle_Foco = Combo_Valor
			Case "Valor" : Controle_Foco = Text_Valor
		End Select
		' Controle_Foco is an Object, so Mensagem_Erro is late-bound. The button itself never gets
		' a message.
		If Controle_Foco IsNot B_Gravar Then Controle_Foco.Mensagem_Erro = ex.Message
		' When no field was identified, the title is "Erro"; otherwise it is "Atenção". Either
		' way, the chosen control is passed so it can take the focus.
		Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, If(Campo = "", "Erro", "Atenção"), ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
	End Sub

#End Region

End Class
