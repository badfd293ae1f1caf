' Code-behind for an accounts maintenance list: it opens the column picker on the saved list
' configuration, prints boletos for Linhas_Boletos, asks the controller to generate account
' emails, and maps F6 to confirming receipt methods.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classes
Partial Public Class Tela_Financeiro_Minha_Lista_Manutencao
	Inherits Tela_Minha_Lista(Of View_Financeiro_Contas_Busca, IFinanceiro_Contas, Classe_Financeiro_Contas_Manutencao_Busca)
	Implements IVerifica_Permissao_Tela_Configuracao_Busca


	Private Sub Bt_Colunas_Click(sender As Object, e As RoutedEventArgs)
		Selecao_Colunas.Exibir(Tela_Raiz, Tela_Em_Si, Configuracao_Minha_Lista.Colunas)
	End Sub


	Private Async Sub Botao_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Imprimir.Click
		Dim _Boleto As New Classe_Controle_Texto_Boleto
		' The clicked button is passed along with the boleto lines.
		Await _Boleto.Imprimir_Boleto(Tela_Raiz, Tela_Em_Si, Linhas_Boletos, sender)
	End Sub


	Private Async Sub Tela_Financeiro_Minha_Lista_Manutencao_Imprimir(sender As Object, e As EventArgs) Handles Botao_Email.Click
		Await Controlador.Gerar_Email_Contas(Tela_Em_Si)
	End Sub


	Private Async Sub Tela_PreviewKeyDown(sender As Object, e As KeyEventArgs)
		If (e.Key = Key.F6) Then
			Await Formas_Recebimento_Confirmou()
		End If
	End Sub
End Class
