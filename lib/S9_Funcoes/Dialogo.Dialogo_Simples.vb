Imports System.Windows
Imports System.Windows.Controls

Partial Public Class Dialogo

    ''' <summary>Small prompts of the screens.</summary>
    Public Class Dialogo_Simples

        ''' <summary>
        ''' The master password prompt: a function refused to the user is released by the password of a superuser. With
        ''' Senha_Informada, the password already in Senha is checked; otherwise (when Solicitar) the password is asked for
        ''' in a modal prompt over the window of Container, and kept in Senha. Possui_Permissao tells whether it is the
        ''' password of an active superuser; Msg_Erro says why not (cancelled or wrong password).
        ''' </summary>
        Public Shared Sub Modulo_Solicitar_Senha_Master(Solicitar As Boolean, ByRef Msg_Erro As String, ByRef Senha As String,
                                                        Senha_Informada As Boolean, ByRef Possui_Permissao As Boolean,
                                                        Optional Container As UIElement = Nothing)
            Possui_Permissao = False
            Msg_Erro = ""
            If Not Senha_Informada Then
                If Not Solicitar Then
                    Msg_Erro = "Esta função exige a senha master."
                    Exit Sub
                End If
                Dim Digitada = Pedir_Senha(Container)
                If Digitada Is Nothing Then
                    Msg_Erro = "Operação cancelada."
                    Exit Sub
                End If
                Senha = Digitada
            End If
            Possui_Permissao = Seguranca.Classe_Segurancas.Senha_Master_Confere(Senha)
            If Not Possui_Permissao Then Msg_Erro = "Senha master incorreta."
        End Sub

        ''' <summary>The password typed in a modal prompt; Nothing when cancelled.</summary>
        Private Shared Function Pedir_Senha(Container As UIElement) As String
            Dim Campo As New PasswordBox With {.Margin = New Thickness(0, 6, 0, 10)}
            Dim Ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(0, 0, 6, 0)}
            Dim Cancelar As New Button With {.Content = "Cancelar", .IsCancel = True, .Width = 80}
            Dim Botoes As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
            Botoes.Children.Add(Ok)
            Botoes.Children.Add(Cancelar)
            Dim Painel As New StackPanel With {.Margin = New Thickness(16)}
            Painel.Children.Add(New TextBlock With {.Text = "Informe a senha master para liberar esta função."})
            Painel.Children.Add(Campo)
            Painel.Children.Add(Botoes)
            Dim Janela As New Window With {.Title = "Senha master", .Content = Painel, .Width = 340, .SizeToContent = SizeToContent.Height,
                                           .ResizeMode = ResizeMode.NoResize, .WindowStyle = WindowStyle.ToolWindow,
                                           .WindowStartupLocation = WindowStartupLocation.CenterScreen, .ShowInTaskbar = False}
            Dim Dona = If(Container Is Nothing, Nothing, Window.GetWindow(Container))
            If Dona IsNot Nothing Then
                Janela.Owner = Dona
                Janela.WindowStartupLocation = WindowStartupLocation.CenterOwner
            End If
            AddHandler Ok.Click, Sub() Janela.DialogResult = True
            AddHandler Janela.Loaded, Sub() Campo.Focus()
            Return If(Janela.ShowDialog() = True, Campo.Password, Nothing)
        End Function

    End Class

End Class
