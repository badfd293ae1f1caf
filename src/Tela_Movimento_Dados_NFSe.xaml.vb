Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' The NFS-e data of a service movement (Controlador_Movimento.Controlador_Dados_NFSe.Linha): one
''' field per data item of the row, Gravar saves the row, Voltar closes and gives the focus back.
''' </summary>
Public Class Tela_Movimento_Dados_NFSe

    Public ReadOnly Property Controlador_Movimento As Classe_Movimento

    ''' <summary>The data were saved (the movement screen then sends its NFS-e).</summary>
    Public Event Gravou()

    Private ReadOnly _Retorno_Foco As UIElement

    Public Sub New(Controlador_Movimento As Classe_Movimento, Retorno_Foco As UIElement)

        InitializeComponent()

        _Controlador_Movimento = Controlador_Movimento
        _Retorno_Foco = Retorno_Foco

    End Sub

    Private Sub Tela_Movimento_Dados_NFSe_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If Grid_Campos.Children.Count > 0 Then Exit Sub

        ' The screen sets the movement's order on the row after creating this panel, so the fields
        ' are laid out once it is shown.
        Dim Linha As Object = Controlador_Movimento.Controlador_Dados_NFSe.Linha
        Grid_Campos.DataContext = Linha

        For Each Propriedade In Linha.GetType().GetProperties()
            If Not Propriedade.CanWrite OrElse Propriedade.Name.StartsWith("Ordem") Then Continue For
            Dim Tipo = If(Nullable.GetUnderlyingType(Propriedade.PropertyType), Propriedade.PropertyType)
            If Not (Tipo.IsPrimitive OrElse Tipo Is GetType(String) OrElse Tipo Is GetType(Decimal) OrElse Tipo Is GetType(Date)) Then Continue For

            Grid_Campos.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
            Dim Linha_Grid = Grid_Campos.RowDefinitions.Count - 1

            Dim Rotulo As New TextBlock With {.Text = Propriedade.Name.Replace("_", " ") & ":", .Margin = New Thickness(0, 4, 10, 4), .VerticalAlignment = VerticalAlignment.Center}
            Grid.SetRow(Rotulo, Linha_Grid)
            Grid_Campos.Children.Add(Rotulo)

            Dim Campo As FrameworkElement
            If Tipo Is GetType(Boolean) Then
                Campo = New CheckBox With {.VerticalAlignment = VerticalAlignment.Center}
                Campo.SetBinding(CheckBox.IsCheckedProperty, New Binding(Propriedade.Name))
            Else
                Campo = New JaltaRioControls.JaltaRioTextBox With {.Margin = New Thickness(0, 2, 0, 2)}
                Campo.SetBinding(TextBox.TextProperty, New Binding(Propriedade.Name) With {.StringFormat = If(Tipo Is GetType(Date), "d", Nothing)})
            End If
            Grid.SetRow(Campo, Linha_Grid)
            Grid.SetColumn(Campo, 1)
            Grid_Campos.Children.Add(Campo)
        Next

    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        Try
            Controlador_Movimento.Controlador_Dados_NFSe.Gravar_Linha()
            Fechar()
            RaiseEvent Gravou()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
        End Try

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Fechar()
    End Sub

    Private Sub Tela_Movimento_Dados_NFSe_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F2
                e.Handled = True
                B_Gravar_Click(B_Gravar, Nothing)
            Case Key.Escape
                e.Handled = True
                Fechar()
        End Select
    End Sub

    Private Sub Fechar()
        Modulo_Animacoes.Ocultar_Tela(Me, Foco:=_Retorno_Foco)
    End Sub

End Class
