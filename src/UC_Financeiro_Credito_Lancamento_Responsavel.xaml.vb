' A confirmation panel that requires the parent screen's current line to have a non-empty
' Responsavel before it is saved. Confirming validates that value, saves the line through the
' parent's controller, hides the panel and raises Confirmou_Impressao. The constructor flag
' decides whether a cancel option and the main text are shown. F2 and Escape act as the confirm
' and cancel buttons.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.ComponentModel
Imports TXTextControl.DocumentServer
Imports S9_Funcoes

Partial Public Class UC_Financeiro_Credito_Lancamento_Responsavel
    Inherits System.Windows.Controls.UserControl


#Region "Declaração das Variáveis"
    Public Event Confirmou_Impressao()
#End Region

#Region "Propriedades"

    Public ReadOnly Property Tela_Pai As DockedScreen
        Get
            ' The Static local keeps the first lookup for this instance and reuses it, so if no
            ' DockedScreen ancestor exists on that first read, the property keeps returning
            ' Nothing.
            Static resultado As DockedScreen = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of DockedScreen)(Me, Nothing)
            Return resultado
        End Get
    End Property
#End Region
#Region "Métodos"

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        Call Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub
#End Region
#Region "Inicialização"


    Public Sub New(Solicitar_Confirmacao As Boolean)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' With no confirmation requested, the cancel button is collapsed, which also makes Escape
        ' do nothing in the KeyDown handler.
        If Solicitar_Confirmacao = False Then
            Me.B_Cancelar.Visibility = Visibility.Collapsed
            Me.B_Confirmar.Content = "Confirmar"
            Me.Texto_Principal.Visibility = Visibility.Hidden
        End If
    End Sub
#End Region

    Private Sub B_Confirmar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Confirmar.Valida_Gravacao
        ' Setting e.Ocorreu_Erro reports the failure back to B_Confirmar, and returning skips the
        ' save and hide steps.
        If Tela_Pai.Controlador.Linha.Responsavel.Trim.Length = 0 Then
            e.Ocorreu_Erro = True
            Responsavel.Mensagem_Erro = "O campo 'Responsável' deve ser preenchido."
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Responsavel.Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Responsavel)
            Exit Sub
        End If
        Call Tela_Pai.Controlador.Gravar_Linha()
        ' Confirmou_Impressao is raised from the callback handed to Ocultar_Tela, not directly.
        Call Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub() RaiseEvent Confirmou_Impressao())
    End Sub

    Private Sub UC_Financeiro_Credito_Lancamento_Responsavel_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set up front and reset in Case Else, so F2 and Escape are consumed even when
        ' their buttons are disabled or hidden.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Confirmar.IsEnabled Then Call B_Confirmar.Gravar(False)
            Case Key.Escape
                If B_Cancelar.Visibility = Visibility.Visible Then
                    If Botoes_Controle_Tela.IsEnabled Then Call B_Cancelar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Financeiro_Credito_Lancamento_Responsavel_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag lives per instance, so focus moves to Responsavel only on the first
        ' Loaded, even if Loaded fires again.
        Static Executado As Boolean = False
        If Executado Then Exit Sub
        Executado = True
        Call Responsavel.Focus()
    End Sub

End Class
