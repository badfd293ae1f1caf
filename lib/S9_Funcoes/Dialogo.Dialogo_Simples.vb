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

        ''' <summary>
        ''' The prompt of another employee's release: his code or nickname and his password, asked in a modal prompt over
        ''' the window of Container with the text given. False when cancelled.
        ''' </summary>
        Public Shared Function Pedir_Funcionario_Senha(Texto As String, ByRef Funcionario As String, ByRef Senha As String,
                                                       Optional Container As UIElement = Nothing) As Boolean
            Dim Campo_Funcionario As New TextBox With {.Margin = New Thickness(0, 2, 0, 6)}
            Dim Campo_Senha As New PasswordBox With {.Margin = New Thickness(0, 2, 0, 10)}
            Dim Painel As New StackPanel With {.Margin = New Thickness(16)}
            Painel.Children.Add(New TextBlock With {.Text = Texto, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 0, 0, 8)})
            Painel.Children.Add(New TextBlock With {.Text = "Funcionário (código ou apelido)"})
            Painel.Children.Add(Campo_Funcionario)
            Painel.Children.Add(New TextBlock With {.Text = "Senha"})
            Painel.Children.Add(Campo_Senha)
            If Not Mostrar_Prompt("Liberação", Painel, Container, Campo_Funcionario) Then Return False
            Funcionario = Campo_Funcionario.Text.Trim()
            Senha = Campo_Senha.Password
            Return True
        End Function

        ''' <summary>Shows the panel with OK and Cancelar in a modal window over Container's window; True on OK.</summary>
        Private Shared Function Mostrar_Prompt(Titulo As String, Painel As StackPanel, Container As UIElement, Foco As Control) As Boolean
            Dim Ok As New Button With {.Content = "OK", .IsDefault = True, .Width = 80, .Margin = New Thickness(0, 0, 6, 0)}
            Dim Cancelar As New Button With {.Content = "Cancelar", .IsCancel = True, .Width = 80}
            Dim Botoes As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
            Botoes.Children.Add(Ok)
            Botoes.Children.Add(Cancelar)
            Painel.Children.Add(Botoes)
            Dim Janela As New Window With {.Title = Titulo, .Content = Painel, .Width = 340, .SizeToContent = SizeToContent.Height,
                                           .ResizeMode = ResizeMode.NoResize, .WindowStyle = WindowStyle.ToolWindow,
                                           .WindowStartupLocation = WindowStartupLocation.CenterScreen, .ShowInTaskbar = False}
            Dim Dona = If(Container Is Nothing, Nothing, Window.GetWindow(Container))
            If Dona IsNot Nothing Then
                Janela.Owner = Dona
                Janela.WindowStartupLocation = WindowStartupLocation.CenterOwner
            End If
            AddHandler Ok.Click, Sub() Janela.DialogResult = True
            AddHandler Janela.Loaded, Sub() Foco.Focus()
            Return Janela.ShowDialog() = True
        End Function

        ''' <summary>The password typed in a modal prompt; Nothing when cancelled.</summary>
        Private Shared Function Pedir_Senha(Container As UIElement) As String
            Dim Campo As New PasswordBox With {.Margin = New Thickness(0, 6, 0, 10)}
            Dim Painel As New StackPanel With {.Margin = New Thickness(16)}
            Painel.Children.Add(New TextBlock With {.Text = "Informe a senha master para liberar esta função."})
            Painel.Children.Add(Campo)
            Return If(Mostrar_Prompt("Senha master", Painel, Container, Campo), Campo.Password, Nothing)
        End Function

    End Class

End Class
