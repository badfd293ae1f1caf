Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Sets an element's current visibility (the attached Visibilidade.Visibilidade_Atual) and so its
''' Visibility. Panels may also call it as their own method (Grid.SetVisibilidade_Atual(...)).
''' </summary>
Public Module Modulo_Visibilidade

    ''' <summary>
    ''' Sets the element's current visibility; Concluido runs afterwards.
    ''' </summary>
    Public Sub SetVisibilidade_Atual(Elemento As DependencyObject, Valor As Visibility, Optional Concluido As Action = Nothing)
        If Elemento Is Nothing Then Exit Sub
        Elemento.SetValue(Visibilidade.Visibilidade_AtualProperty, Valor)
        ' The property may already hold Valor while Visibility was changed directly.
        If TypeOf Elemento Is UIElement Then DirectCast(Elemento, UIElement).Visibility = Valor
        If Concluido IsNot Nothing Then Concluido()
    End Sub

    ''' <summary>
    ''' Shows the element (Visivel) or hides it as Oculto (Collapsed or Hidden).
    ''' </summary>
    Public Sub SetVisibilidade_Atual(Elemento As DependencyObject, Visivel As Boolean, Optional Oculto As Visibility = Visibility.Collapsed, Optional Concluido As Action = Nothing)
        SetVisibilidade_Atual(Elemento, If(Visivel, Visibility.Visible, Oculto), Concluido)
    End Sub

    <Extension()>
    Public Sub SetVisibilidade_Atual(Painel As Panel, Valor As Visibility, Optional Concluido As Action = Nothing)
        SetVisibilidade_Atual(DirectCast(Painel, DependencyObject), Valor, Concluido)
    End Sub

    <Extension()>
    Public Sub SetVisibilidade_Atual(Painel As Panel, Visivel As Boolean, Optional Oculto As Visibility = Visibility.Collapsed, Optional Concluido As Action = Nothing)
        SetVisibilidade_Atual(DirectCast(Painel, DependencyObject), Visivel, Oculto, Concluido)
    End Sub

    ''' <summary>Shows the panel (Visivel) or collapses it.</summary>
    <Extension()>
    Public Sub SetVisibility(Painel As Panel, Visivel As Boolean)
        SetVisibilidade_Atual(DirectCast(Painel, DependencyObject), Visivel)
    End Sub

End Module
