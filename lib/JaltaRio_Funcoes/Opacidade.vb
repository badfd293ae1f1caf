Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

''' <summary>
''' Fades an element's opacity from De (-1: the current opacity) to Para over Tempo milliseconds,
''' after Atraso milliseconds. With Alterar_Visibilidade the element is made visible before a
''' fade-in and collapsed after a fade-out to 0. callback runs when the animation ends.
''' </summary>
Public Module Opacidade

    Public Sub Animar_Opacidade(Elemento As UIElement, Optional De As Double = -1, Optional Para As Double = 1, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = False)
        If Elemento Is Nothing Then
            If callback IsNot Nothing Then callback()
            Exit Sub
        End If

        Dim Inicio As Double = If(De < 0, Elemento.Opacity, De)
        If Alterar_Visibilidade AndAlso Para > 0 Then Elemento.Visibility = Visibility.Visible

        Dim Animacao As New DoubleAnimation(Inicio, Para, New Duration(TimeSpan.FromMilliseconds(Math.Max(Tempo, 0)))) With {
            .BeginTime = TimeSpan.FromMilliseconds(Math.Max(Atraso, 0)),
            .FillBehavior = FillBehavior.Stop
        }
        AddHandler Animacao.Completed, Sub()
                                           ' The final value stays as a local value so later changes are not
                                           ' held by the animation.
                                           Elemento.Opacity = Para
                                           If Alterar_Visibilidade AndAlso Para <= 0 Then Elemento.Visibility = Visibility.Collapsed
                                           If callback IsNot Nothing Then callback()
                                       End Sub
        Elemento.Opacity = Inicio
        Elemento.BeginAnimation(UIElement.OpacityProperty, Animacao)
    End Sub

    ' Panels, borders and scroll viewers also call it as their own method; other elements call
    ' the module (an unqualified call inside a screen keeps reaching the module).
    <Extension()>
    Public Sub Animar_Opacidade(Elemento As Panel, Optional De As Double = -1, Optional Para As Double = 1, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = False)
        Animar_Opacidade(DirectCast(Elemento, UIElement), De, Para, Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Animar_Opacidade(Elemento As Decorator, Optional De As Double = -1, Optional Para As Double = 1, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = False)
        Animar_Opacidade(DirectCast(Elemento, UIElement), De, Para, Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Animar_Opacidade(Elemento As ScrollViewer, Optional De As Double = -1, Optional Para As Double = 1, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = False)
        Animar_Opacidade(DirectCast(Elemento, UIElement), De, Para, Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

End Module
