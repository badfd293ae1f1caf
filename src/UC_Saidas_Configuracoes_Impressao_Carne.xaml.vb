' Opens one of two popups, Ajuda_Carne_Argox or Ajuda_Cod_Barras_Carne_Argox, when the mouse is
' released on its matching button. Each popup is a fresh instance and reads no settings from this
' control.
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Input

Public Class UC_Saidas_Configuracoes_Impressao_Carne

    ''' <summary>
    ''' A new popup is built on every release, so each click gets its own instance. Mostrar receives
    ''' this control and the clicked button, with Nothing as the third argument.
    ''' </summary>
    Private Sub B_Ajuda_Carne_Argox_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Carne_Argox.MouseUp
        Dim NovoAjuda_Carne_Argox = New Ajuda_Carne_Argox
        NovoAjuda_Carne_Argox.Mostrar(Me, B_Ajuda_Carne_Argox, Nothing)
    End Sub

    ''' <summary>
    ''' Same as the handler above, but it opens the barcode popup from its own button.
    ''' </summary>
    Private Sub B_Ajuda_Cod_Barras_Carne_Argox_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Cod_Barras_Carne_Argox.MouseUp
        Dim NovoAjuda_Cod_Barras_Carne_Argox = New Ajuda_Cod_Barras_Carne_Argox
        NovoAjuda_Cod_Barras_Carne_Argox.Mostrar(Me, B_Ajuda_Cod_Barras_Carne_Argox, Nothing)
    End Sub

End Class
