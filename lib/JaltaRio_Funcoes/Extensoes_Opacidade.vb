Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Shows (fade to 1) or hides (fade to 0) an element; see Opacidade.Animar_Opacidade. Panels,
''' borders, scroll viewers, content controls and text blocks also call them as their own methods; other elements call the
''' module, so an unqualified Exibir inside a screen keeps reaching the screens' own Exibir.
''' </summary>
Public Module Extensoes_Opacidade

    ' Tempo is Double here so that a Decimal time given for a ContentControl widens to this one and binds,
    ' while an Integer time still goes to the more specific overloads below.
    Public Sub Exibir(Elemento As UIElement, Optional Tempo As Double = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Opacidade.Animar_Opacidade(Elemento, -1, 1, CInt(Tempo), Atraso, callback, Alterar_Visibilidade)
    End Sub

    Public Sub Ocultar(Elemento As UIElement, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Opacidade.Animar_Opacidade(Elemento, -1, 0, Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Exibir(Elemento As Panel, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Exibir(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Ocultar(Elemento As Panel, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Ocultar(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Exibir(Elemento As Decorator, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Exibir(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Ocultar(Elemento As Decorator, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Ocultar(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Exibir(Elemento As ScrollViewer, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Exibir(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Ocultar(Elemento As ScrollViewer, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Ocultar(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Exibir(Elemento As ContentControl, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Exibir(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Ocultar(Elemento As ContentControl, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Ocultar(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Ocultar(Elemento As ContentControl, Ao_Terminar As Opacidade_CallBack)
        Ocultar(DirectCast(Elemento, UIElement), 200, 0, Ao_Terminar, True)
    End Sub

    <Extension()>
    Public Sub Exibir(Elemento As TextBlock, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Exibir(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Ocultar(Elemento As TextBlock, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Ocultar(DirectCast(Elemento, UIElement), Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

End Module
