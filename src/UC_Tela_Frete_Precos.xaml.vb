' Handles the add and remove buttons of the weight-price grid, passing both changes to the
' freight-state controller reached through the parent screen. Before a change it calls
' Forcar_Carregar(True) on the parent's DChecker. Errors from adding are shown in a modal dialog.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Public Class UC_Tela_Frete_Precos

	Public Tela_Pai As UC_Tela_Frete

	''' <summary>
	''' Tela_Pai must be set before any button is clicked, because this property reads through it on
	''' each access.
	''' </summary>
	Private ReadOnly Property Controlador As Classe_Frete_Transporte_Proprio
		Get
			Return Tela_Pai.Controlador
		End Get
	End Property


	Public Sub New()
		InitializeComponent()
	End Sub

	Private Sub B_Adicionar_Peso_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Peso.Click

		' Focus target for the error dialog; it stays on the add button unless the error concerns
		' the final weight.
		Dim Controle_Foco As Control = B_Adicionar_Peso

		Tela_Pai.DChecker.Forcar_Carregar(True)

		Try
			CType(Controlador, Classe_Frete).Controlador_Frete_Estado.Adiciona_Peso()

			Peso_Inicial.Focus()

		Catch ex As Exception
			'Se for erro de peso, seta o foco no menor
			If ex.Message = "O campo 'Peso Final' não pode ser igual a zero. Favor corrigir." _
			OrElse ex.Message = "O campo 'Peso Final' não pode ser inferior ao campo 'Peso Inicial'. Favor corrigir." Then
				Controle_Foco = Peso_Final_Por_Peso
				Peso_Final_Por_Peso.Mensagem_Erro = ex.Message
			End If

			Dim Dialogo As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", ex.Message,,,,, Tamanhos_Dialogo_Modal.Médio,, Controle_Foco)
		End Try

	End Sub

	Private Sub B_Apagar_Peso_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Peso.Click

		Dim Lista_Selecionados As List(Of Frete_Peso)

		' With no rows selected, it only shows a dialog focused on the parent's save button and
		' changes nothing.
		If Datagrid_Precos.SelectedItems.Count = 0 Then

			Dim Dialogo_Selecao As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
			  "Atenção",
			  "Selecione ao menos uma linha para remover.",
			  ,,,,
			  Tamanhos_Dialogo_Modal.Médio, , Tela_Pai.B_Gravar)

			Exit Sub
		Else
			Tela_Pai.DChecker.Forcar_Carregar(True)
			' The cast expects every selected row to be a Frete_Peso.
			Lista_Selecionados = Datagrid_Precos.SelectedItems.Cast(Of Frete_Peso).ToList

			CType(Controlador, Classe_Frete).Controlador_Frete_Estado.Remove_Pesos(Lista_Selecionados)
		End If

	End Sub

End Class
