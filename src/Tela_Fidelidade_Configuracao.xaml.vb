' Edits the loyalty-program settings through a controller that loads its data in the constructor
' and then serves as the DataContext for the bindings. Once the screen has loaded, a change
' checker watches the screen's content and turns the save button on or off. F2 or the save button
' raises Valida_Gravacao, which saves, writes a log entry and restarts the checker. If validation
' fails, the matching field gets an error message and a dialog is shown.
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports S9_Ambiente

Imports System.Windows.Input

Partial Public Class Tela_Fidelidade_Configuracao

	Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Configuracao_Fidelidade

	Private _Controlador_Configuracoes As New Classe_Configuracoes_Fidelidade

	Private WithEvents _DChecker As New DirtyChecker

	Public Sub New()
		InitializeComponent()
		' The search runs with an empty argument before the controller becomes the DataContext, so
		' the bindings read the state after the search.
		_Controlador_Configuracoes.Pesquisar("")

		DataContext = _Controlador_Configuracoes
	End Sub

	Private Sub Tela_Configuracoes_Gerais_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

		' The key is marked handled by default, and only Case Else clears the mark. While CTRL is
		' down, the key is swallowed without any action.
		e.Handled = True

		If Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.CTRL) Then
			Exit Sub
		End If


		Select Case e.Key

			Case Key.F1
				Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

			Case Key.F2
				If Me.B_Gravar.IsEnabled Then
					' Focus moves to the button before saving, so a text field that updates its
					' binding on LostFocus pushes its value first.
					Me.B_Gravar.Focus()
					Me.B_Gravar.Gravar(False)
				End If

			Case Key.Escape
				If Me.Botoes_Controle_Tela.IsEnabled Then
					Me.Botoes_Controle_Tela.Fechar()
				End If

			Case Else
				e.Handled = False
		End Select

	End Sub

#Region "Botoes"

	Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
		B_Gravar.IsEnabled = e.Dirty
	End Sub


	Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

		Dim ctrl As System.Windows.Controls.Control = B_Gravar
		Dim msg_erro As String = ""

		Try

			_Controlador_Configuracoes.Gravar()

			S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Outros, S9_Classe_Dados.Util.Log.[Enum].Telas.Configuracao_Fidelidade, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.NENHUM, "Alterou configurações")

			' Restarting after a successful save makes the saved values the checker's new starting
			' point.
			_DChecker.Start()
			Funcoes.Limpa_Mensagens_Erro(Me)

		Catch ev_campo_obrigatorio As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
			e.Ocorreu_Erro = True
			msg_erro = ev_campo_obrigatorio.Message

			' Only the validity-period field is matched here. For any other field name, focus
			' stays on B_Gravar and no field gets a message.
			Select Case (ev_campo_obrigatorio.Nome_Campo)
				Case ("Tempo de validade dos pontos")
					ctrl = Validade_Pontos
					DirectCast(Validade_Pontos, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ev_campo_obrigatorio.Message
			End Select

			Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg_erro, Nothing, Nothing, False, "",
			  Tamanhos_Dialogo_Modal.Dois_Terco_Tela, Nothing, ctrl, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)

		Catch ex As Exception
			e.Ocorreu_Erro = True
			msg_erro = ex.Message

			Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg_erro, Nothing, Nothing, False, "",
			  Tamanhos_Dialogo_Modal.Dois_Terco_Tela, Nothing, ctrl, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
		End Try
	End Sub

#End Region


	Private Sub Tela_Fidelidade_Configuracao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

		' A Static local keeps its value per instance, so the checker setup runs on the first
		' Loaded only, even if the screen loads again.
		Static carregado As Boolean = False

		If carregado Then Exit Sub
		carregado = True

		_DChecker.Container = Tela_Em_Si
		_DChecker.Start()

	End Sub
End Class
