Imports System.Runtime.CompilerServices
Imports System.Windows.Input
Imports System.Windows.Threading

''' <summary>The busy mouse pointer over the whole program while something is searched.</summary>
Public Module Modulo_Cursor

    Public Sub Cursor_Ocupado()
        Mouse.OverrideCursor = Cursors.Wait
    End Sub

    Public Sub Cursor_Normal()
        Mouse.OverrideCursor = Nothing
    End Sub

    ''' <summary>
    ''' The busy mouse pointer from now until the element's thread has done the work queued on it and is idle again;
    ''' then the pointer there was before comes back.
    ''' </summary>
    <Extension()>
    Public Sub Mouse_Tempo_Execucao(Elemento As DispatcherObject)
        Dim Anterior As Cursor = Mouse.OverrideCursor
        Mouse.OverrideCursor = Cursors.Wait
        Elemento.Dispatcher.BeginInvoke(DispatcherPriority.ApplicationIdle, New Action(Sub() Mouse.OverrideCursor = Anterior))
    End Sub

    ''' <summary>The busy mouse pointer over the element (a screen) until AUTIL_Cursor_Default.</summary>
    Public Sub AUTIL_Cursor_Wait(Elemento As System.Windows.FrameworkElement)
        Elemento.Cursor = Cursors.Wait
    End Sub

    ''' <summary>The element's own mouse pointer again.</summary>
    Public Sub AUTIL_Cursor_Default(Elemento As System.Windows.FrameworkElement)
        Elemento.Cursor = Nothing
    End Sub

End Module
