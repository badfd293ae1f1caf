Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

''' <summary>
''' The attached property Selecao_Ao_Focar: a text box with it selects all its text when it gets
''' the focus.
''' </summary>
Public Class Selecao_Texto

    Public Shared ReadOnly Selecao_Ao_FocarProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Selecao_Ao_Focar", GetType(Boolean), GetType(Selecao_Texto),
                                            New PropertyMetadata(False, AddressOf Selecao_Ao_Focar_Alterada))

    Public Shared Function GetSelecao_Ao_Focar(Elemento As DependencyObject) As Boolean
        Return CBool(Elemento.GetValue(Selecao_Ao_FocarProperty))
    End Function

    Public Shared Sub SetSelecao_Ao_Focar(Elemento As DependencyObject, Valor As Boolean)
        Elemento.SetValue(Selecao_Ao_FocarProperty, Valor)
    End Sub

    Private Shared Sub Selecao_Ao_Focar_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Texto = TryCast(d, TextBoxBase)
        If Texto Is Nothing Then Exit Sub
        RemoveHandler Texto.GotKeyboardFocus, AddressOf Ganhou_Foco
        If CBool(e.NewValue) Then AddHandler Texto.GotKeyboardFocus, AddressOf Ganhou_Foco
    End Sub

    Private Shared Sub Ganhou_Foco(sender As Object, e As KeyboardFocusChangedEventArgs)
        DirectCast(sender, TextBoxBase).SelectAll()
    End Sub

End Class
