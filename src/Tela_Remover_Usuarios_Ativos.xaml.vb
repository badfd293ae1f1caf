' A WPF window shows the active user sessions bound to a Classe_Usuarios_Ativos controller and
' offers two actions: disconnect everyone, or leave the system. Disconnect-all first checks a
' permission flag. If the controller's date check passes, it disconnects all users, informs the
' operator, writes a log entry and then runs the exit path. Otherwise it opens a password control
' that holds a reference back to this window. The exit path sets Sair_Sistema, deletes this
' computer's session row for the current system type and closes the window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Shop9Controle
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports JaltaRio_Classe_Dados.Ex_Classe_Dados

Public Class Tela_Remover_Usuarios_Ativos
#Region "  Propriedades  "
    ''' <summary>
    ''' Starts False and is set to True only by the exit handler, so it stays readable after the
    ''' window has closed.
    ''' </summary>
    Public Property Sair_Sistema As Boolean = False

    Private _Controlador As Classe_Usuarios_Ativos
    Public ReadOnly Property Controlador As Classe_Usuarios_Ativos
        Get
            ' The object is created lazily with the Retaguarda system type only when no controller
            ' is held, for example when the constructor was given Nothing.
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Usuarios_Ativos(Classe_Usuarios_Ativos.Tipos_Sistema.Retaguarda)
            End If
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Used only to filter the DELETE on exit; the log message uses the controller's Tipo_Sistema
    ''' instead, and the two can differ.
    ''' </summary>
    Private _Sistema_Atual As Classe_Usuarios_Ativos.Tipos_Sistema
#End Region
#Region "  Construtores  "
    Public Sub New(ByVal Controlador_Usuarios_Ativos As Classe_Usuarios_Ativos,
                   ByVal Sistema_Atual As Classe_Usuarios_Ativos.Tipos_Sistema)

        InitializeComponent()

        _Controlador = Controlador_Usuarios_Ativos
        _Sistema_Atual = Sistema_Atual

        ' Binds through the property rather than the field, so a Nothing argument still yields the
        ' default controller.
        Me.DataContext = Controlador

    End Sub

#End Region
#Region "  Eventos  "
    Private Sub B_Desconectar_Todos_Usuarios_Click(sender As Object, e As RoutedEventArgs) Handles B_Desconectar_Todos_Usuarios.Click

        ' The permission check runs before anything else. The denial dialog's close callback moves
        ' focus to the next element.
        If Classe_Permissoes_Telas_Configuracao.DESCONECTAR_USUARIOS_ATIVOS = False Then

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si,
                           "Atenção",
                           "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para desconectar todos os usuários ativos.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing,
                           Sub()
                               MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                           End Sub,
                           "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        ' When this check returns True, everyone is disconnected with no password. Otherwise the
        ' password control below takes over.
        If Controlador.Verifica_Diferenca_Entre_Data() = True Then

            Controlador.Desconectar_Usuarios_Ativos(False)

            Dialogo_Modal.Mostrar("Atenção", "Todos usuários foram desconectados. Saia e entre novamente no sistema.",
                                  Me.B_Desconectar_Todos_Usuarios, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)

            Gravar_Log(Modulo_Log.Sair_Do_Sistema, Enumerador.Tela_Origem_Logs.Login, Tipo_Log.Sistema, Nivel_Log.Normal,
                       "Todos usuários foram desconectados automaticamente pelo MAC " & Ambiente.Computador_Atual.MAC_Address &
                       " Computador: " & System.Environment.MachineName & ", Sistema: " & Controlador.Tipo_Sistema,
                       0L, 0D, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

            ' Reuses the exit handler, which ignores its sender and event arguments, so passing
            ' Nothing is harmless.
            Me.B_Sair_Sistema_Click(Nothing, Nothing)

        Else

            Dim PasswordControl As New UC_Remover_Usuarios_Contra_Senha With {.Tela_Pai = Me}
            Exibir_Tela(PasswordControl, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True,
                        Sub()
                            PasswordControl.Senha_Fornecida.Focus()
                        End Sub,
                        Nothing, True, Nothing)

        End If

    End Sub

    Private Sub B_Sair_Sistema_Click(sender As Object, e As RoutedEventArgs) Handles B_Sair_Sistema.Click

        Me.Sair_Sistema = True

        ' ExecuteSqlCommand turns {0} and {1} into command parameters. The enum's name string is
        ' compared with SISTEMA.
        Me.Controlador.Contexto_Lista.Database.ExecuteSqlCommand("DELETE FROM USUARIOS_ATIVOS" & ' tabela
                                                                 " WHERE SISTEMA = {0}" & ' Tipo Sistema
                                                                 " AND MAC = {1}", ' MAC do computador atual
                                                                 JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(_Sistema_Atual),
                                                                 Ambiente.Computador_Atual.MAC_Address)

        Me.Close()

    End Sub

    Private Sub DataGrid_Usuarios_Ativos_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Usuarios_Ativos.SelectionChanged

        ' Items are only ever marked True here, so deselecting a row does not clear its
        ' Selecionado flag.
        If DataGrid_Usuarios_Ativos.SelectedItems.Count = 0 Then Exit Sub

        For Each Item As Usuarios_Ativos In DataGrid_Usuarios_Ativos.SelectedItems
            Item.Selecionado = True
        Next

    End Sub

    Private Sub Tela_Remover_Usuarios_Ativos_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Gives initial keyboard focus to the disconnect-all button.
        B_Desconectar_Todos_Usuarios.Focus()
    End Sub
#End Region
End Class
