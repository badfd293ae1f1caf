' Limits typing across a chain of ten problem text boxes in a WPF user control that belongs to an
' order-service entry screen. Each of Problema_Box1 through Problema_Box9 handles PreviewTextInput
' by calling the Transfere_Texto_Tamanho_Maximo extension with two arguments: the string-field
' maximum length held by the parent screen's service-order controller, and the next box in
' sequence. The only shared state is Tela_Pai, through which every handler reaches that
' controller.
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classes.Extencoes
Imports S9_Funcoes.Extensoes
Imports S9_Utilitarios_Dados

Public Class UC_Movimento_Ordem_Servico_Lancamento_Problemas

#Region "VONTADE DE COMEÇAR QUE VAI DAR CERTO "

#Region "VARIAVEIS DA TELA"
	''' <summary>
	''' Must be assigned before the user types in any box, because every handler dereferences
	''' Tela_Pai.Controlador; Nothing here raises a NullReferenceException on the first keystroke,
	''' and a controller that is not a Classe_Saida_Tela_Ordem_Servico makes the CType cast throw
	''' InvalidCastException.
	''' </summary>
	Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento
#End Region

#Region "CONTROLES"

#End Region

#Region "CONSTRUTOR "
	''' <summary>
	''' InitializeComponent must run first, since it creates the Problema_Box controls whose events
	''' the Handles clauses below are bound to.
	''' </summary>
	Public Sub New()

		' Nesta chamada é requerido pelo Windows(R) Form Designer.
		InitializeComponent()

		' Adicione qualquer inicialização após a chamada InitializeComponent().
	End Sub
#End Region

#End Region

#Region "ROTINAS DE TRATAMENTO DE CARACTERE"

	''' <summary>
	''' The limit is read from the controller on every keystroke rather than cached, so a changed
	''' Tamanho_Maximo_Campos_String applies to the very next input; here the target passed is
	''' Problema_Box2.
	''' </summary>
	Private Sub Problema_Box1_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box1.PreviewTextInput
		Problema_Box1.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box2)
	End Sub

	Private Sub Problema_Box2_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box2.PreviewTextInput
		Problema_Box2.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box3)
	End Sub

	Private Sub Problema_Box3_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box3.PreviewTextInput
		Problema_Box3.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box4)
	End Sub

	Private Sub Problema_Box4_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box4.PreviewTextInput
		Problema_Box4.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box5)
	End Sub

	Private Sub Problema_Box5_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box5.PreviewTextInput
		Problema_Box5.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box6)
	End Sub

	Private Sub Problema_Box6_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box6.PreviewTextInput
		Problema_Box6.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box7)
	End Sub

	Private Sub Problema_Box7_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box7.PreviewTextInput
		Problema_Box7.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box8)
	End Sub

	Private Sub Problema_Box8_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box8.PreviewTextInput
		Problema_Box8.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box9)
	End Sub

	''' <summary>
	''' Last link of the chain: Box9 passes Problema_Box10 as its target, and this file attaches no
	''' PreviewTextInput handler to Problema_Box10 itself.
	''' </summary>
	Private Sub Problema_Box9_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Problema_Box9.PreviewTextInput
		Problema_Box9.Transfere_Texto_Tamanho_Maximo(CType(Me.Tela_Pai.Controlador, Classe_Saida_Tela_Ordem_Servico).Controlador_Movimento_Ordem_Servico.Tamanho_Maximo_Campos_String, Problema_Box10)
	End Sub

#End Region

End Class
