Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes.Modulo_Animacoes


Partial Public Class Tela_Ver_XML


    Private _Retorno_Foco As Control




    Public Sub New(ByVal Retorno_Foco As Control)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        _Retorno_Foco = Retorno_Foco

    End Sub
    Public Sub New(ByVal XML As String, ByVal Retorno_Foco As Control)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Retorno_Foco = Retorno_Foco
        Visualizar_XML.Text = XML

    End Sub


    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        ' The callback hands focus back to the control given to the constructor.
        Call Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)

    End Sub

    Private Sub Tela_Ver_XML_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.Escape Then

            ' Escape takes the same path as the Voltar button, so both ways out restore focus
            ' the same way. Marking the key handled stops it from reaching parent screens.
            B_Voltar_Click(sender, e)

            e.Handled = True

        End If

    End Sub

    Private Sub Tela_Ver_XML_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded fires again whenever the control re-enters the visual tree. This per-instance
        ' flag limits the initial focus move to the first load.
        Static Jah_Executado As Boolean = False

        If Jah_Executado Then Exit Sub
        Jah_Executado = True

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.[Next]))

    End Sub

End Class
