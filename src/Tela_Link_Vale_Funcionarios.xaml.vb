' Shows an employee voucher and lets the user open the linked employee record on top of it. The
' constructor works out the voucher's order number, and the Loaded handler looks the voucher up by
' that number. If no voucher is found, a dialog appears and the screen hides itself without
' raising Fechou_Tela. The employee button places a Tela_Link_Funcionario inside the first Grid of
' the parent window. When that screen closes, focus returns to this screen's back button.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Funcoes

Public Class Tela_Link_Vale_Funcionarios

#Region " Variáveis "

    Dim _Controlador As New Classe_Link_Vale_Funcionario
    Private _Ordem As Integer
    Private WithEvents _Tela_Funcionario As Tela_Link_Funcionario
    Private Tempo As Decimal = 100

#End Region

#Region " Propriedades "

    ''' <summary>
    ''' The parent window is looked up on first use and cached in a Static local, which is kept per
    ''' instance. If the lookup returns Nothing, nothing is cached and the next read searches the
    ''' visual tree again.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Window
        Get
            Static Pai As Window
            If Pai Is Nothing Then
                Pai = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing)
            End If
            Return Pai
        End Get
    End Property

#End Region

#Region " Eventos "

    Public Event Fechou_Tela()

#End Region

#Region " Construtoras "

    Public Sub New(Ordem As Integer, Optional Utilizando_Financeiro_Contas As Boolean = False)

        ' Chamada obrigatória pelo designer.
        InitializeComponent()

        ' When the screen is opened from financial accounts, the number received is turned into
        ' the voucher's order by the controller; otherwise it is used as is.
        If Utilizando_Financeiro_Contas Then
            _Ordem = _Controlador.Retorna_Ordem_Vale(Ordem)
        Else
            _Ordem = Ordem
        End If

        Me.DataContext = _Controlador

        ' O código a ser adicionado após a chamada InitializeComponent() será colocado aqui.

        Me.DataContext = _Controlador

    End Sub

#End Region

#Region " Subs "

    Private Sub Tela_Carregada() Handles Me.Loaded

        If Not _Controlador.Acha1(Function(F) F.Ordem = _Ordem, Nothing, True) Then
            ' The dialog's callback only hides the screen, so listeners of Fechou_Tela are not
            ' notified when the voucher is missing.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Vale não encontrado.", Nothing, Nothing, False, "", , Nothing, Nothing, Sub() Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing), "", TextAlignment.Center, False, True, False)
        End If

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

    Private Sub B_Nome_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles B_Nome_Funcionario.Click

        ' An employee order of zero means no employee is linked, so nothing is opened.
        If _Controlador.Linha.Ordem_Funcionario = 0 Then Exit Sub

        Dim Grid As IEnumerable(Of DependencyObject) = Arvore_Visual.Localiza_Visual_Children(Tela_Pai, GetType(Grid), Nothing)

        ' The field is declared WithEvents, so Sub_Tela_Fechou handles the close of whichever
        ' employee screen was opened last.
        _Tela_Funcionario = New Tela_Link_Funcionario(_Controlador.Linha.Ordem_Funcionario, True)

        ' The new screen is placed in the first Grid found under the parent window; if there is
        ' none, FirstOrDefault gives Nothing as the host.
        Modulo_Animacoes.Exibir_Tela(_Tela_Funcionario, DirectCast(Grid.FirstOrDefault(), Grid), Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Sub_Tela_Fechou() Handles _Tela_Funcionario.Fechou_Tela

        B_Voltar.Focus()

    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Escape is marked handled and, if the back button is enabled, triggers it; other keys are
        ' reset to unhandled.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                If B_Voltar.IsEnabled Then
                    B_Voltar_Click(Nothing, Nothing)
                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

End Class
