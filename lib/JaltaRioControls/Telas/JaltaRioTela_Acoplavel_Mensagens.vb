Imports System.Windows.Threading

Partial Public Class JaltaRioTela_Acoplavel

    ''' <summary>Shows a message the user must acknowledge, over the window that shows the screen.</summary>
    Public Sub Mostrar_Dialog(Mensagem As String)
        Mostrar_Aviso(Mensagem, "Atenção", MessageBoxImage.Warning, Nothing)
    End Sub

    ''' <summary>
    ''' Shows a notice at the foot of the screen without taking the keyboard focus from where it is; a click on it
    ''' closes it. With Fechar_Sozinho it also closes by itself after a few seconds. A screen with no root grid shows
    ''' the message as a dialog instead.
    ''' </summary>
    Public Sub Mensagem_Sem_Foco(Mensagem As String, Optional Fechar_Sozinho As Boolean = False)
        Dim Raiz = Tela_Raiz
        If Raiz Is Nothing Then
            Mostrar_Dialog(Mensagem)
            Return
        End If

        Dim Aviso As New Border With {
            .Background = New SolidColorBrush(Color.FromRgb(&HFF, &HF8, &HDC)),
            .BorderBrush = Brushes.DarkGoldenrod,
            .BorderThickness = New Thickness(1),
            .CornerRadius = New CornerRadius(3),
            .Padding = New Thickness(12, 8, 12, 8),
            .Margin = New Thickness(10),
            .HorizontalAlignment = HorizontalAlignment.Stretch,
            .VerticalAlignment = VerticalAlignment.Bottom,
            .Focusable = False,
            .Cursor = Cursors.Hand,
            .Child = New TextBlock With {.Text = Mensagem, .TextWrapping = TextWrapping.Wrap}
        }
        If Raiz.RowDefinitions.Count > 0 Then Grid.SetRowSpan(Aviso, Raiz.RowDefinitions.Count)
        If Raiz.ColumnDefinitions.Count > 0 Then Grid.SetColumnSpan(Aviso, Raiz.ColumnDefinitions.Count)
        Panel.SetZIndex(Aviso, Integer.MaxValue)

        Dim Fechar_Aviso As Action = Sub() Raiz.Children.Remove(Aviso)
        AddHandler Aviso.MouseLeftButtonUp, Sub() Fechar_Aviso()
        Raiz.Children.Add(Aviso)

        If Fechar_Sozinho Then
            Dim Relogio As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(5)}
            AddHandler Relogio.Tick, Sub()
                                         Relogio.Stop()
                                         Fechar_Aviso()
                                     End Sub
            Relogio.Start()
        End If
    End Sub

    ''' <summary>Shows a required field left blank (a validation of an action), then gives the focus back to Dono, the field it names.</summary>
    Public Sub MostrarAvisoCampoObrigatorio(Erro As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco, Dono As Object)
        Mostrar_Aviso(Erro.Message, "Atenção", MessageBoxImage.Warning, Dono)
    End Sub

    ''' <summary>Shows a field only the Corporate edition takes as given, then gives the focus back to Dono.</summary>
    Public Sub MostrarAvisoCampoCorporate(Erro As S9_Excecao.Excecoes.Validacao.Campo_Corporate, Dono As Object)
        Mostrar_Aviso(Erro.Message, "Atenção", MessageBoxImage.Warning, Dono)
    End Sub

    ''' <summary>Shows a field given wrong, then gives the focus back to Dono.</summary>
    Public Sub MostrarAvisoCampoIncorreto(Erro As S9_Excecao.Excecoes.Validacao.Campo_Incorreto, Dono As Object)
        Mostrar_Aviso(Erro.Message, "Atenção", MessageBoxImage.Warning, Dono)
    End Sub

    ''' <summary>Shows the error that stopped an action, then gives the focus back to Dono when there is one.</summary>
    Public Sub MostrarErroGenerico(Erro As Exception, Dono As Object)
        Mostrar_Aviso(Erro.Message, "Erro", MessageBoxImage.Error, Dono)
    End Sub

    Private Sub Mostrar_Aviso(Mensagem As String, Titulo As String, Imagem As MessageBoxImage, Dono As Object)
        Dim Janela = Janela_Responsavel
        If Janela Is Nothing Then
            MessageBox.Show(Mensagem, Titulo, MessageBoxButton.OK, Imagem)
        Else
            MessageBox.Show(Janela, Mensagem, Titulo, MessageBoxButton.OK, Imagem)
        End If
        Dim Elemento = TryCast(Dono, UIElement)
        If Elemento IsNot Nothing Then Elemento.Focus()
    End Sub

End Class
