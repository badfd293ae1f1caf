Imports System.Windows

''' <summary>
''' The background of the application (its main window) under the screens shown over it: Atualizar redraws it once
''' a screen over it finished appearing or going (the callback of an opacity animation), so that no trace of the
''' darkening stays on it.
''' </summary>
Public Module Fundo

    Public Sub Atualizar()
        Dim Janela = If(Application.Current Is Nothing, Nothing, Application.Current.MainWindow)
        If Janela Is Nothing Then Exit Sub
        Janela.InvalidateVisual()
        Janela.UpdateLayout()
    End Sub

End Module
