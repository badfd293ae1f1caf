Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' The message body of a popup dialog (Dialogo_Popup.Interface_Usuario): the text, wrapped in the width given, in the
''' style named when the resources hold it; Enter or Escape on it closes its dialog.
''' </summary>
Public Class Dialogo_Popup_Content
    Inherits UserControl

    Private ReadOnly _Texto As New TextBlock With {.TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(10)}
    Private _Dialogo As Dialogo_Popup.Interface_Usuario

    Public Sub New()
        Content = _Texto
        Focusable = True
        AddHandler KeyDown, Sub(S, E)
                                If _Dialogo IsNot Nothing AndAlso (E.Key = Key.Enter OrElse E.Key = Key.Escape) Then
                                    E.Handled = True
                                    _Dialogo.Fechar()
                                End If
                            End Sub
    End Sub

    Public Sub Popular(Mensagem As String, Dialogo As Dialogo_Popup.Interface_Usuario, Optional Largura As Double = 0,
                       Optional Altura As Object = Nothing, Optional Alinhamento As Object = Nothing, Optional Estilo As String = "")
        _Dialogo = Dialogo
        _Texto.Text = If(Mensagem, "")
        If Largura > 0 Then _Texto.MaxWidth = Largura
        If TypeOf Altura Is Double Then Height = CDbl(Altura)
        If TypeOf Alinhamento Is TextAlignment Then _Texto.TextAlignment = CType(Alinhamento, TextAlignment)
        Dim Estilo_Texto = If(String.IsNullOrEmpty(Estilo), Nothing, TryCast(TryFindResource(Estilo), Style))
        If Estilo_Texto IsNot Nothing AndAlso (Estilo_Texto.TargetType Is Nothing OrElse Estilo_Texto.TargetType.IsAssignableFrom(GetType(TextBlock))) Then _Texto.Style = Estilo_Texto
    End Sub

End Class
