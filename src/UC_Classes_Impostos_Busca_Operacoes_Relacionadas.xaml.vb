' A user control that, when a ListBox inside it changes selection, searches the related tax
' operations for that tax class on a background task, using its own operations controller.
' Double-clicking an operation in Lista_Operacoes makes the parent search screen's controller find
' that operation's tax class by its order and then the operation itself, also off the UI thread.
' The parent screen is found by walking up the visual tree and kept once found.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports System.Windows.Markup
Imports JaltaRio_Funcoes

Partial Public Class RelatedOperationsView
	Dim _Clicou_Lista_Operacoes As Boolean = False

#Region "Variaveis e Propriedades"
	Private _Controlador_Operacoes As New Classe_Classe_Imposto_Operacao

	Dim _Task_Atual_Carregando_Operacoes As System.Threading.Tasks.Task = Nothing
	Dim _Proxima_Classe_Carregar_Operacoes As Classe_Imposto = Nothing

	Private _parentScreen As Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos)
#End Region

	Public Sub New()
		InitializeComponent()
		' Registered on the control itself so that SelectionChanged events bubbling up from any
		' child selector reach one handler; the handler acts only on ListBox sources.
		Me.AddHandler(Selector.SelectionChangedEvent, New RoutedEventHandler(AddressOf Selector_SelectionChangedEvent))
	End Sub

	Private Async Sub Selector_SelectionChangedEvent(d As System.Windows.DependencyObject, e As SelectionChangedEventArgs)
		If e.OriginalSource Is Nothing Then Exit Sub

		If TypeOf e.OriginalSource Is ListBox Then
			Dim ListBoxAtual As ListBox = e.OriginalSource

			' The tax class the list carries in Tag, or the one chosen on it (the search's results); any other gives
			' Nothing, which makes the load below exit without searching.
			Dim Item As Classe_Imposto = TryCast(If(ListBoxAtual.Tag, ListBoxAtual.SelectedItem), Classe_Imposto)

			Carrega_Operacoes_Menu_Lateral(Tela_Pai.Controlador, ListBoxAtual, Item)
		End If
	End Sub

	Public ReadOnly Property Tela_Pai() As Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos)
		Get
			' The lookup runs only while the field is still unset, so a lookup that returned
			' Nothing is tried again on the next access.
			If _parentScreen Is Nothing Then
				_parentScreen = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos))(Me, Nothing)
			End If
			Return _parentScreen
		End Get
	End Property

	Private Async Function Carrega_Operacoes_Menu_Lateral(Controlador As Classe_Classe_Imposto, ListBox As ListBox, Item As Classe_Imposto) As System.Threading.Tasks.Task
		If Item Is Nothing Then
			Exit Function
		End If

		' The search runs on a thread-pool thread so the UI stays responsive; Item.Ordem selects
		' which tax class's operations are loaded.
		Await System.Threading.Tasks.Task.Run(
		Sub()
			Controlador_Operacoes.Pesquisar(Item.Ordem, True)
		End Sub)
	End Function

	Public ReadOnly Property Controlador_Operacoes() As Classe_Classe_Imposto_Operacao
		Get
			Return _Controlador_Operacoes
		End Get
	End Property

	Private Async Sub Lista_Operacoes_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Operacoes.MouseDoubleClick
		Dim View_Operacao As View_Classe_Imposto_Operacao = TryCast(Lista_Operacoes.SelectedItem, View_Classe_Imposto_Operacao)

		If View_Operacao Is Nothing Then Exit Sub

		Await System.Threading.Tasks.Task.Run(
		Function()
			' AndAlso makes the operation lookup run only when the tax class was found first, so
			' the operation is always searched within the right class.
			Return Tela_Pai.Controlador.Acha1(View_Operacao.Ordem_Classe_Imposto, True) AndAlso Tela_Pai.Controlador.Controlador_Operacoes.Acha1(Function(O) O.Ordem = View_Operacao.Ordem, Nothing, True)
		End Function)
	End Sub
End Class
