' Dockable screen that runs a SAT status query through a controller that is also its binding
' source, and shows any query error in a modal dialog.
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Recursos
Imports S9_Ambiente
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Input


Public Class Tela_SAT_Consultar_Status : Inherits JaltaRioTela_Acoplavel

    Private _Controlador As New Classe_Sat_Consulta_Status_Operacao
    Private _Tela_Espera As Espera_Cinza

    Public Sub New()

        MyBase.New()

        'Este Chamado é requerido pelo Designer.
        InitializeComponent()

        ' This controller replaces the one the field was created with, so the bindings and
        ' Consultar use the same instance.
        _Controlador = New Classe_Sat_Consulta_Status_Operacao
        DataContext = _Controlador

        'Add any initialization after the InitializeComponent() call. 

    End Sub

    Private Sub B_Consultar_Click(sender As Object, e As RoutedEventArgs) Handles B_Consultar.Click

        ' Any exception from the query is caught and its message is shown in a medium-sized error
        ' dialog.
        Try
            _Controlador.Consultar()


        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Consultar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End Try

    End Sub

    Private Sub Tela_SAT_Consultar_Status_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        B_Consultar.Focus()

    End Sub

    Private Sub Tela_SAT_Consultar_Status_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Handled is set first and cleared again for every key except Escape, so other keys still
        ' reach the rest of the screen.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape
                ' While the screen is disabled, Escape stays handled but does not close it.
                If Me.IsEnabled = False Then Exit Sub
                Cabecalho.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

End Class
