Imports System.Windows.Threading

Partial Public Class JaltaRioTela_Acoplavel

    ''' <summary>Shows a message the user must acknowledge, over the window that shows the screen.</summary>
    Public Sub Mostrar_Dialog(Mensagem As String)
        Dim Janela = Janela_Responsavel
        If Janela Is Nothing Then
            MessageBox.Show(Mensagem, "Atenção", MessageBoxButton.OK, MessageBoxImage.Warning)
        Else
            MessageBox.Show(Janela, Mensagem, "Atenção", MessageBoxButton.OK, MessageBoxImage.Warning)
        End If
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

End Class
