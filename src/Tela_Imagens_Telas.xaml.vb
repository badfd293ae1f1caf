' Dockable screen that binds to a lazily created image controller and passes user actions on to
' it. The constructor builds the UI and only then sets the controller as DataContext. This order
' matters because creating the controller reads the Lista_Imagens dispatcher, so that list must
' already exist. F1 opens the help tied to Tela_Enum and Escape closes the screen. The request
' button asks the controller for messages and shows any exception in a dialog.
Imports System.Windows
Public Class Tela_Imagens_Telas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Imagens_Telas
        End Get
    End Property

    Dim WithEvents _Controlador_Imagens As S9_Classes.Classe_Imagens_Telas

    Public ReadOnly Property Controlador_Imagens As S9_Classes.Classe_Imagens_Telas
        Get
            If _Controlador_Imagens Is Nothing Then
                ' This is first reached in the constructor after InitializeComponent, so
                ' Lista_Imagens is already set when its Dispatcher is read here.
                _Controlador_Imagens = New S9_Classes.Classe_Imagens_Telas With {.ListBox_Imagens_Dispatcher = Me.Lista_Imagens.Dispatcher}
            End If
            Return _Controlador_Imagens
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador_Imagens
    End Sub
    Private Sub Tela_Imagens_Telas_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and only keys without a case are released back to
        ' other handlers.
        e.Handled = True
        Select Case e.Key
            Case Input.Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Input.Key.Escape
                Fechar(True)
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub Tela_Loaded() Handles Me.Loaded
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub
    Private Sub B_Solicitar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Solicitar.Click

        Try
            Controlador_Imagens.Mensagens_Requisicao()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, vbCritical, ex.Message, , , , , , , B_Solicitar)
        End Try

    End Sub
    Private Sub B_Ajuda_Ver_Telas_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Ver_Telas.MouseUp
        ' Static keeps the last popup across clicks, so a new one is created only when none exists
        ' yet or the previous one was closed. Repeated clicks on an open popup do nothing.
        Static x As Ajuda_Ver_Telas
        If x Is Nothing OrElse x.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            x = New Ajuda_Ver_Telas
            x.Mostrar(Me, Me.B_Ajuda_Ver_Telas)
        End If
    End Sub

End Class
