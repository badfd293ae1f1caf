''' <summary>
''' Title strip written at the top of a popup's content: shows the popup's title and a close button, and takes the
''' place of the popup's own title bar.
''' </summary>
Public Class CabecalhoPopup
    Inherits ContentControl

    Private ReadOnly _Titulo As New TextBlock With {.FontWeight = FontWeights.Bold, .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(8, 0, 8, 0)}
    Private ReadOnly _B_Fechar As New Button With {.Content = "X", .Width = 24, .Focusable = False, .Background = Brushes.Transparent, .BorderThickness = New Thickness(0)}

    Public Sub New()
        Dim Painel As New DockPanel
        DockPanel.SetDock(_B_Fechar, Dock.Right)
        Painel.Children.Add(_B_Fechar)
        Painel.Children.Add(_Titulo)
        Content = Painel
        AddHandler _B_Fechar.Click, Sub()
                                        Dim P = Popup_Dono()
                                        If P IsNot Nothing Then P.Fechar()
                                    End Sub
        AddHandler Loaded, Sub()
                               Dim P = Popup_Dono()
                               If P Is Nothing Then Return
                               _Titulo.Text = P.Texto_Do_Titulo
                               P.Ocultar_Barra_Titulo()
                           End Sub
    End Sub

    Private Function Popup_Dono() As JaltaRioPopup
        Dim Elemento As DependencyObject = Me
        Do
            Elemento = If(LogicalTreeHelper.GetParent(Elemento), VisualTreeHelper.GetParent(Elemento))
        Loop Until Elemento Is Nothing OrElse TypeOf Elemento Is JaltaRioPopup
        Return DirectCast(Elemento, JaltaRioPopup)
    End Function

End Class
