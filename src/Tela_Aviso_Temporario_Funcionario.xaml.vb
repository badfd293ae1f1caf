' Shows a temporary notice with a caption and a message, and stores the user's "don't show again"
' choice when the window closes. The constructor fills the texts and decides whether the copy
' button appears. The close button and Escape both use one handler, which passes the stored
' function and the choice to Atualizar_Funcao, hides the window and raises Fechou.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes.Classe_Avisos_Temporarios_Funcionarios
Imports S9_Classes.Classe_Parametros
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes

Public Class Tela_Aviso_Temporario_Funcionario

    Public Event Fechou()
    ''' <summary>
    ''' Kept from the constructor so the close handler can report which notice the choice applies
    ''' to.
    ''' </summary>
    Dim _Funcao As Avisos_Funcoes

    Public Sub New(Titulo As String, Mensagem As String, Funcao As Avisos_Funcoes, Exibir_Copiar As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Funcao = Funcao
        Texto_Cabecalho.Text = Titulo
        Texto_Mensagem.Text = Mensagem

        If Exibir_Copiar Then
            B_Copiar.Visibility = Visibility.Visible
        Else
            B_Copiar.Visibility = Visibility.Collapsed
        End If

    End Sub

    Private Sub B_Copiar_Click(sender As Object, e As RoutedEventArgs) Handles B_Copiar.Click

        Clipboard.SetText(Texto_Mensagem.Text)

    End Sub

    Private Sub B_Fechar_Click() Handles B_Fechar.Click
        ' The second argument is the inverse of the checkbox, so ticking "don't show" sends False.
        Atualizar_Funcao(_Funcao, Not Nao_Mostrar.IsChecked)

        ' Fechou is raised from the lambda given to Ocultar_Tela, not directly here.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou(), False, Nothing)
    End Sub


    Private Sub Tela_Aviso_Temporario_Funcionario_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Only Escape is consumed; any other key is set back to unhandled so it keeps routing.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                B_Fechar_Click()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Aviso_Temporario_Funcionario_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub
End Class
