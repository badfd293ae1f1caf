' Event handlers for a docked collection-entry screen, most of which act on controls and the
' controller owned by Tela_Pai rather than on this screen itself. Focus handlers select existing
' text, Escape goes back, and the calendar is held at or after the server date. Step and
' information buttons write fixed text, technique and agreement buttons tick a parent checkbox
' before showing the readme overlay, and the 30-day step button opens the info panel.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes

Partial Public Class DockedScreen
	Inherits JaltaRioTela_Acoplavel
	Implements INotifyPropertyChanged


	Private Sub Tb_Observacao_Passos_Cobranca_GotFocus(sender As Object, e As RoutedEventArgs)
		Dim tb As TextBox = sender
		tb.SelectAll()
	End Sub


	Private Sub Tb_Observacao_Informacoes_Cobranca_GotFocus(sender As Object, e As RoutedEventArgs)
		Dim tb As TextBox = sender
		tb.SelectAll()
	End Sub


	''' <summary>
	''' Runs on key release during the preview phase, so Escape goes back even when a child control
	''' has focus.
	''' </summary>
	Private Sub Tela_PreviewKeyUp(sender As Object, e As KeyEventArgs)
		If (e.Key = System.Windows.Input.Key.Escape) Then
			Me.Voltar()
		End If
	End Sub

	Private Sub Calendario_envio_carta_registrada_DisplayDateChanged(sender As Object, e As CalendarDateChangedEventArgs)
		Dim _Calendario As Calendario = sender

		Dim _Hoje As Date = Ambiente.Data_Servidor

		' Uses the server date rather than the local clock, so browsing to an earlier month snaps
		' back to today; the reassignment raises this event again, but the date is then no longer
		' earlier, so it stops.
		If (_Calendario.DisplayDate < _Hoje) Then _Calendario.DisplayDate = _Hoje
	End Sub


	Private Sub B_Todos_Passos_Click(sender As Object, e As RoutedEventArgs)
		' AppendText adds no separator, so repeated clicks run the phrase together.
		Tela_Pai.Rt_Observacao_Passos_Cobranca.AppendText("Sem contato com o cliente")
	End Sub


	Private Sub B_Todas_Informacoes_Click(sender As Object, e As RoutedEventArgs)
		Tela_Pai.Rt_Observacao_Informacoes_Cobranca.AppendText("Sem contato com o cliente")
	End Sub


	Private Sub B_Escolher_Tecnica_Click(sender As Object, e As RoutedEventArgs)
		Tela_Pai.Chk_Tecnica_Cobranca.IsChecked = True

		Dim _README As New UC_Contas_Receber_Lancamento_Cobranca_Readme(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si_Readme)
		Modulo_Animacoes.Exibir_Tela(_README, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si_Readme)
	End Sub


	Private Sub B_Escolher_Acordo_Click(sender As Object, e As RoutedEventArgs)
		Tela_Pai.Chk_Acordo_Cobrado.IsChecked = True

		Dim _README As New UC_Contas_Receber_Lancamento_Cobranca_Readme(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si_Readme)
		Modulo_Animacoes.Exibir_Tela(_README, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si_Readme)
	End Sub


	Private Sub B_Mudanca_Passo_30_Click(sender As Object, e As RoutedEventArgs)
		If Not Tela_Pai.Controlador.Cobranca.Cobranca_Selecionada.Passo_Aviso_30 Then
			' Transparencia_1 acts as a guard: it is set to 0.3 before the panel opens, so further
			' clicks while it is nonzero open no second panel.
			If Modulo_Animacoes.Transparencia_1 = 0 Then
				Modulo_Animacoes.Transparencia_1 = 0.3
				Dim _Informacao As New UC_Contas_Receber_Lancamento_Cobranca_Info(Tela_Pai, (Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro))
				Dim _CB_Canvas_Full_Height As Canvas = Tela_Pai.Controlador.Get_CB_Canvas_Full_Height

				Modulo_Animacoes.Exibir_Tela(_Informacao, _CB_Canvas_Full_Height, Tela_Pai.Tela_Em_Si_Info_Cobranca)
			End If
		End If
	End Sub

End Class
