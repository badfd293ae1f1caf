' A user control that offers a choice in Opcoes and lets the user go on or cancel. The container's
' parent decides what happens next by handling Cancelou or Proxima_Tela. A dirty checker watches
' Tela_Em_Si and enables B_Ok only after something in it has changed. F2 and Escape act as the two
' buttons, and focus starts on Opcoes once the control is loaded.
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Interaction logic for UC_Fiscal_Configurar_Filial.xaml
''' </summary>
Partial Public Class UC_Fiscal_Configurar_Filial
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    Public Event Cancelou()
    Public Event Proxima_Tela(Somente_Cadastro As Boolean)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _DChecker.Container = Tela_Em_Si
        ' Container must be assigned before Start so the checker knows which element tree to
        ' watch.
        _DChecker.Start()


    End Sub
#Region "Eventos"

    Private Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        RaiseEvent Cancelou()
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As RoutedEventArgs) Handles B_Ok.Click
        ' Only index 1 means registration only; index 0, any other index, or -1 with nothing
        ' selected all give False.
        Dim Somente_Cadastro As Boolean = Opcoes.SelectedIndex = 1
        RaiseEvent Proxima_Tela(Somente_Cadastro)
    End Sub
#End Region

#Region "Propriedades"
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Ok.IsEnabled = e.Dirty
    End Sub
#End Region

    Private Sub UC_Fiscal_Rel_Espelho_MFD_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is assumed handled up front and released in Case Else, so unrelated keys still
        ' reach parents and other controls.
        e.Handled = True
        Select Case e.Key

            Case Key.F2
                ' This check keeps F2 from bypassing the dirty check that disables B_Ok.
                If B_Ok.IsEnabled Then
                    B_Ok_Click(sender, e)
                End If

            Case Key.Escape
                B_Cancelar_Click(sender, e)

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Fiscal_Configurar_Filial_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Opcoes.Focus()
    End Sub
End Class
