' Filter panel for a freight search screen. Gravar saves the filter list and Limpar resets the
' filter's properties, both through the parent screen's controller. If no parent has been set, it
' is found by walking up the visual tree the first time it is needed.
Imports JaltaRio_Classe_Dados
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Windows
Imports S9_Funcoes

Public Class UC_Entrega_Filtro

	Inherits UserControl

#Region "PROPRIEDADES"

	Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, DeliveryScreen)

	Public Property Nao_Altera_Filtro As Boolean = False
	Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, DeliveryScreen)
		Get

			' The parent is looked up on first access and then cached; if the lookup gives
			' Nothing, it is tried again on the next access.
			If _Tela_Pai Is Nothing Then
				_Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, DeliveryScreen))(Me, Nothing)
			End If

			Return _Tela_Pai

		End Get
		Set(value As Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, DeliveryScreen))
			_Tela_Pai = value
		End Set
	End Property

#End Region

	Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

		Try

			' Assumes the parent's controller is a Classe_Frete and that its filter controller is
			' a JaltaRioClasse_Dados of Configuracoes_Filtros, because that cast is what exposes
			' Gravar_Lista.
			CType(CType(Tela_Pai.Controlador, Classe_Frete).Controlador_Frete_Filtro, JaltaRioClasse_Dados(Of Configuracoes_Filtros, S9DbContext)).Gravar_Lista()

		Catch ex As Exception

			' A failure while saving is caught here and shown as a summary modal dialog over the
			' parent screen, with the exception message under a fixed heading line.
			Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao gravar." & vbCrLf & vbCrLf & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Dialogo_Resumido, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)

		End Try

	End Sub
	Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click

		' Reaches the filter through the same parent controller as saving, but it is not wrapped
		' in the error dialog.
		CType(Tela_Pai.Controlador, Classe_Frete).Controlador_Frete_Filtro.Limpar_Propriedades()

	End Sub
End Class
