Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Classe_Dados

''' <summary>
''' The choice of how a report is delivered: Selecionar lays a panel with one button per kind offered over the
''' screen (Container), keeps the rest of the screen (Container_Desabilitar) disabled while it is open and returns
''' the kind chosen, or Nao_Informado when the choice is cancelled (Esc or Cancelar).
''' </summary>
Public Class Tela_Selecao_Impressao
    Inherits UserControl

    Private ReadOnly _Modo As Enumerados.Enum_Tela_Selecao_Impressao
    Private ReadOnly _Padrao As Classes.Enum_Tipo_Impressao
    Private ReadOnly _Opcoes As Classes.Enum_Tipo_Impressao()
    Private _Escolhido As Classes.Enum_Tipo_Impressao = Classes.Enum_Tipo_Impressao.Nao_Informado
    Private _Espera As DispatcherFrame

    ''' <summary>Modo: what is asked; Padrao: the kind focused first; Opcoes: the kinds offered, in that order.</summary>
    Public Sub New(Modo As Enumerados.Enum_Tela_Selecao_Impressao, Padrao As Classes.Enum_Tipo_Impressao, Opcoes As Classes.Enum_Tipo_Impressao())
        _Modo = Modo
        _Padrao = Padrao
        _Opcoes = If(Opcoes, New Classes.Enum_Tipo_Impressao() {})
    End Sub

    ''' <summary>The caption of a kind of delivery.</summary>
    Public Shared Function Descricao(Tipo As Classes.Enum_Tipo_Impressao) As String
        Select Case Tipo
            Case Classes.Enum_Tipo_Impressao.Impresso : Return "Impressora"
            Case Classes.Enum_Tipo_Impressao.Tela : Return "Tela"
            Case Classes.Enum_Tipo_Impressao.PDF : Return "PDF"
            Case Classes.Enum_Tipo_Impressao.Excel : Return "Excel"
            Case Classes.Enum_Tipo_Impressao.Word_Matricial : Return "Word (matricial)"
            Case Classes.Enum_Tipo_Impressao.Word_X : Return "Word"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>Shows the choice over Container and waits for it; Nao_Informado when cancelled.</summary>
    Public Function Selecionar(Container As Panel, Container_Desabilitar As UIElement) As Classes.Enum_Tipo_Impressao
        _Escolhido = Classes.Enum_Tipo_Impressao.Nao_Informado
        Dim Painel As New StackPanel With {.Margin = New Thickness(16)}
        Painel.Children.Add(New TextBlock With {.Text = "Imprimir em:", .FontWeight = FontWeights.Bold, .Margin = New Thickness(0, 0, 0, 8)})
        Dim Primeiro As Button = Nothing
        For Each Tipo In _Opcoes
            Dim Opcao = Tipo
            Dim Botao As New Button With {.Content = Descricao(Opcao), .MinWidth = 160, .Margin = New Thickness(0, 2, 0, 2), .Padding = New Thickness(10, 4, 10, 4)}
            AddHandler Botao.Click, Sub() Fechar(Opcao)
            If Primeiro Is Nothing OrElse Opcao = _Padrao Then Primeiro = Botao
            Painel.Children.Add(Botao)
        Next
        Dim Cancelar As New Button With {.Content = "Cancelar", .IsCancel = True, .MinWidth = 160, .Margin = New Thickness(0, 10, 0, 0), .Padding = New Thickness(10, 4, 10, 4)}
        AddHandler Cancelar.Click, Sub() Fechar(Classes.Enum_Tipo_Impressao.Nao_Informado)
        Painel.Children.Add(Cancelar)
        AddHandler PreviewKeyDown, Sub(s As Object, e As KeyEventArgs)
                                       If e.Key = Key.Escape Then e.Handled = True : Fechar(Classes.Enum_Tipo_Impressao.Nao_Informado)
                                   End Sub
        Content = New Border With {.Child = Painel, .Background = Media.Brushes.White, .BorderBrush = Media.Brushes.Gray,
                                   .BorderThickness = New Thickness(1), .CornerRadius = New CornerRadius(4),
                                   .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center}
        If Container Is Nothing Then Return _Escolhido

        Dim Grade = TryCast(Container, Grid)
        If Grade IsNot Nothing Then
            If Grade.RowDefinitions.Count > 1 Then Grid.SetRowSpan(Me, Grade.RowDefinitions.Count)
            If Grade.ColumnDefinitions.Count > 1 Then Grid.SetColumnSpan(Me, Grade.ColumnDefinitions.Count)
        End If
        Panel.SetZIndex(Me, Integer.MaxValue)
        Dim Habilitado = Container_Desabilitar IsNot Nothing AndAlso Container_Desabilitar.IsEnabled
        If Container_Desabilitar IsNot Nothing Then Container_Desabilitar.IsEnabled = False
        Container.Children.Add(Me)
        If Primeiro IsNot Nothing Then Dispatcher.BeginInvoke(DispatcherPriority.Input, New Action(Sub() Primeiro.Focus())) Else Cancelar.Focus()

        _Espera = New DispatcherFrame
        Dispatcher.PushFrame(_Espera)

        Container.Children.Remove(Me)
        If Container_Desabilitar IsNot Nothing Then Container_Desabilitar.IsEnabled = Habilitado
        Return _Escolhido
    End Function

    Private Sub Fechar(Tipo As Classes.Enum_Tipo_Impressao)
        _Escolhido = Tipo
        If _Espera IsNot Nothing Then _Espera.Continue = False
    End Sub

End Class
