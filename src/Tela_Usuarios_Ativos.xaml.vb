' Shows the active user sessions held by a lazily created controller and lets the user rebuild the
' list or disconnect sessions. The constructor starts a first search at once. Later rebuilds, from
' the button, F2 or the disconnect dialog, show a circular wait overlay before searching again.
' The controller's Pesquisa_Concluida event closes that overlay and reports any exception in a
' dialog.
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Usuarios_Ativos

#Region "Propriedades"

    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Usuarios_Ativos

#Region "Controladores"

    ''' <summary>
    ''' Declared WithEvents so Pesquisa_Concluida reaches the handler below; the Controlador
    ''' property fills it.
    ''' </summary>
    WithEvents _Controlador As S9_Classes.Classe_Usuarios_Ativos

    Public ReadOnly Property Controlador As S9_Classes.Classe_Usuarios_Ativos
        Get
            ' Created on first read, so the constructor's call to Pesquisar builds it with the
            ' system type fixed here.
            If _Controlador Is Nothing Then
                _Controlador = New S9_Classes.Classe_Usuarios_Ativos(S9_Classes.Classe_Usuarios_Ativos.Tipos_Sistema.Shop9)
            End If
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Espera Circular"

    ''' <summary>
    ''' Overlay shown during a rebuild; set in Remontar_Lista_Usuarios_Ativos and cleared when the
    ''' search completes.
    ''' </summary>
    Dim _Espera_Circular_Usuarios As Espera_Circular

#End Region

#End Region

#Region "Construtor"

    Public Sub New()

        InitializeComponent()

        Controlador.Pesquisar("", False)

        DataContext = Me

    End Sub

#End Region

#Region "Controles"

#Region "Remontar Lista"

    Private Sub B_Remontar_Click(sender As Object, e As RoutedEventArgs) Handles B_Remontar.Click

        Remontar_Lista_Usuarios_Ativos()

    End Sub

#End Region

#Region "Desconectar Todos"

    ''' <summary>
    ''' The sessions of the system are offered for disconnection (Tela_Remover_Usuarios_Ativos). Leaving there, or
    ''' disconnecting them all (which asks to enter again), ends this session; else the list is read again.
    ''' </summary>
    Private Sub B_Desconectar_Todos_Usuarios_Click(sender As Object, e As RoutedEventArgs) Handles B_Desconectar_Todos_Usuarios.Click

        ' The same controller and its system type are handed on, and Owner keeps the modal dialog
        ' over this window.
        Dim Tela As New Tela_Remover_Usuarios_Ativos(Controlador, Controlador.Tipo_Sistema) With {.Owner = Window.GetWindow(Me)}
        Tela.ShowDialog()

        If Tela.Sair_Sistema Then
            S9_Ambiente.Ambiente.LogOut()
        Else
            Remontar_Lista_Usuarios_Ativos()
        End If

    End Sub

#End Region

#End Region

#Region "Controlador"

    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        e.Handled = True

        'Fecha o Espera Circular
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Usuarios, 200, 0, True, AddressOf B_Remontar.Focus, False, Nothing)
        ' Cleared so the next rebuild creates a fresh overlay.
        _Espera_Circular_Usuarios = Nothing

        If e.Exception IsNot Nothing Then

            ' The exception message is shown, with a callback that moves focus to the next
            ' control.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

        End If

    End Sub


#End Region

#Region "Teclas de Atalho"

    Private Sub Tela_Usuarios_Ativos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; Case Else puts it back so other keys keep their usual
        ' behaviour.
        e.Handled = True

        Select Case e.Key

            Case Key.F1

                'Ajuda
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)


            Case Key.F2

                'Remontar
                Remontar_Lista_Usuarios_Ativos()
                Me.B_Remontar.Focus()


            Case Key.Escape

                'Fechar Janela
                Fechar(False)

            Case Else


                e.Handled = False

        End Select

    End Sub

#Region "Janela"

    Private Sub Tela_Usuarios_Ativos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.B_Remontar.Focus()

    End Sub

#End Region

#End Region

#Region "Metodos e Funções"

#Region "Remontar Lista de Usuarios Ativos"

    Private Sub Remontar_Lista_Usuarios_Ativos()

        _Espera_Circular_Usuarios = New Espera_Circular

        ' Shown before the search starts so it covers the screen until Pesquisa_Concluida hides
        ' it.
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Usuarios, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

        Controlador.Pesquisar("", False)

    End Sub

#End Region

#End Region

End Class
