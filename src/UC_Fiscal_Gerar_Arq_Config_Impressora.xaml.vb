' Generates a fiscal printer configuration file for the brand picked in Marca_Impressora on a
' background thread, then shows where it was saved and raises Arquivo_Gerado with that path. The
' DirtyChecker watching Grid_Conteudo enables B_Ok only while the content is dirty.
Imports System.Windows
Imports S9_Classes
Imports S9_DirtyChecker
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports System.Threading.Thread
Imports JaltaRioControls
Imports JaltaRio_Boletos.Classe_Boletos
Imports S9_Classe_Dados

Public Class UC_Fiscal_Gerar_Arq_Config_Impressora
	Inherits JaltaRioTela_Acoplavel

	Public Event Arquivo_Gerado(Caminho As String)

	Private WithEvents _DChecker As New DirtyChecker

	Public Sub New()
		InitializeComponent()
		_DChecker.Container = Grid_Conteudo
		_DChecker.Start()
	End Sub

	Private Async Sub B_Ok_Click(sender As Object, e As RoutedEventArgs) Handles B_Ok.Click
		Dim Caminho As String = ""
		Dim Exceção As Exception = Nothing
		' The brand is read here on the UI thread, because WPF controls cannot be read from inside
		' the Task.Run worker.
		Dim Marca As Enumerador.Fiscal_Marcas_Impressoras = CType(Marca_Impressora.Value, Enumerador.Fiscal_Marcas_Impressoras)

		Await Task.Run(
			Sub()
				Dim Gerar_Classe = New Gerar_Arq_Config_Da_Impressora(Marca)

				Try
					Caminho = Gerar_Classe.Gerar_Arquivo

				Catch ex As ImpressoraFiscalException
					Exceção = ex

				End Try
			End Sub)

		' Only ImpressoraFiscalException is captured; then a dialog is shown, Caminho stays empty
		' and Arquivo_Gerado is not raised.
		If Exceção IsNot Nothing Then
			Mostrar_Dialog("O Arquivo de Configuração não pode ser gerado." & vbCrLf & vbCrLf & Exceção.Message)
			Exit Sub
		End If

		Mensagem_Sem_Foco("O arquivo foi gerado com sucesso e salvo em '" & Caminho & "'.", True)
		RaiseEvent Arquivo_Gerado(Caminho)

	End Sub

	Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
		B_Ok.IsEnabled = e.Dirty
	End Sub

End Class
