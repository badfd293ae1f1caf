Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

''' <summary>
''' The text editor of the screens that show or edit a document or an e-mail: a TextControl placed in the screen's
''' placeholder, with its formatting buttons (bold, italic, underline) when asked for. HideForm / ShowForm take it out
''' of sight while a dialog is over the screen; CloseForm removes it and raises Fechou_Tela.
''' </summary>
Public Class TextControlOverlay

    Public Event Fechou_Tela()

    Private ReadOnly _Placeholder As Panel
    Private ReadOnly _Conteudo As DockPanel

    ''' <summary>Placeholder: where the editor goes; Owner: the window of the screen; Exibir_Botoes: show the formatting buttons.</summary>
    Public Sub New(Placeholder As Panel, Owner As Window, Exibir_Botoes As Boolean)
        _Placeholder = Placeholder
        Me.Owner = Owner
        TextControl = New TXTextControl.WPF.TextControl
        Dim Botoes As New StackPanel With {.Orientation = Orientation.Horizontal}
        Botoes.Children.Add(Botao("N", FontWeights.Bold, FontStyles.Normal, EditingCommands.ToggleBold))
        Botoes.Children.Add(Botao("I", FontWeights.Normal, FontStyles.Italic, EditingCommands.ToggleItalic))
        Botoes.Children.Add(Botao("S", FontWeights.Normal, FontStyles.Normal, EditingCommands.ToggleUnderline))
        Botoes.Visibility = If(Exibir_Botoes, Visibility.Visible, Visibility.Collapsed)
        TextControl_Buttons = Botoes
        _Conteudo = New DockPanel
        DockPanel.SetDock(Botoes, Dock.Top)
        _Conteudo.Children.Add(Botoes)
        _Conteudo.Children.Add(TextControl)
        If _Placeholder IsNot Nothing Then _Placeholder.Children.Add(_Conteudo)
    End Sub

    Private Function Botao(Texto As String, Peso As FontWeight, Estilo As FontStyle, Comando As System.Windows.Input.RoutedUICommand) As Button
        Return New Button With {.Content = Texto, .FontWeight = Peso, .FontStyle = Estilo, .Width = 24, .Margin = New Thickness(1),
                                .Command = Comando, .CommandTarget = TextControl, .Focusable = False}
    End Function

    Public ReadOnly Property TextControl As TXTextControl.WPF.TextControl

    ''' <summary>The formatting buttons (a screen may hide them when the text cannot be changed).</summary>
    Public ReadOnly Property TextControl_Buttons As FrameworkElement

    ''' <summary>The window of the screen, and the Viewbox that scales it (when there is one).</summary>
    Public Property Owner As Window
    Public Property ViewBox As Viewbox

    Public Sub HideForm()
        _Conteudo.Visibility = Visibility.Hidden
    End Sub

    Public Sub ShowForm()
        _Conteudo.Visibility = Visibility.Visible
    End Sub

    ''' <summary>Lays the editor out again over its placeholder (the screen's layout changed).</summary>
    Public Sub Reposition(Modo As Integer)
        _Conteudo.InvalidateMeasure()
        _Conteudo.UpdateLayout()
    End Sub

    ''' <summary>Places the picture at the caret.</summary>
    Public Sub Inserir_Imagem(Imagem As TXTextControl.Image)
        TextControl.Images.Add(Imagem)
    End Sub

    Public Sub CloseForm()
        If _Placeholder IsNot Nothing Then _Placeholder.Children.Remove(_Conteudo)
        RaiseEvent Fechou_Tela()
    End Sub

End Class
