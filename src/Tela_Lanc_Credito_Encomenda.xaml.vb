' Shows this credit-entry screen over a container grid, handles its keyboard keys and hides it
' again, and supplies a converter that shows an order-situation string as its enumerator name.
' Opening animates the screen in and then focuses the value field; Escape and the after-print
' handler hide it with the same animation call.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports Xceed.Wpf.DataGrid

Partial Public Class Tela_Lanc_Credito_Encomenda
	Inherits DockedScreen

#Region "Métodos de exibição"

	Public Sub Exibir_Tela_Fora_Menu(Container As Grid, Container_Desabilitar As Grid)

		' Docking, maximize and minimize buttons are hidden when the screen is opened this way.
		With Botoes_Controle_Tela
			.Mostra_Acoplar_Desacoplar = False
			.Mostra_Maximizar_Restaurar = False
			.Mostra_Minimizar = False
		End With
		' Animacao_Fim is the completion callback, so focus moves only after the screen appears.
		Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 300, 0, True, AddressOf Animacao_Fim, Nothing, True, Nothing)
	End Sub

	Private Sub Animacao_Fim()

		Adic_Ret_Valor.Focus()
	End Sub
#End Region

	Private Sub Tela_Lanc_Credito_Ordem_Servico_Apos_Imprimir()

		Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
	End Sub

	Private Sub Tela_Lanc_Credito_Ordem_Servico_PreviewKeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

		Select Case e.Key

		Case Key.Escape
			' While the control buttons are disabled, Escape is left unhandled.
			If Botoes_Controle_Tela.IsEnabled Then
				e.Handled = True
				' The screen hides only when this confirmation returns True.
				If _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
					Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
				End If
			End If

		' F5 and F11 are consumed here.
		Case Key.F5, Key.F11
			e.Handled = True

		End Select

	End Sub
	
End Class

Public Class Converter_Situacao_Encomenda
	Implements System.Windows.Data.IValueConverter

	Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

		' DirectCast throws if the bound value is not a String.
		Return Ex_Enumeradores.Ler_Nome(
			Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Movimento.Situacao_Encomenda, String)(DirectCast(value, String), False))
	End Function

	Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

		Return value
	End Function
End Class
