Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports S9_Funcoes.Animacoes

''' <summary>Grey layer that covers a screen while it is busy (no ring, no text); it catches the clicks.</summary>
Public Class Espera_Cinza
    Inherits UserControl

    Public Sub New()
        Background = New SolidColorBrush(Color.FromArgb(&H80, &H80, &H80, &H80))
        Cursor = Windows.Input.Cursors.Wait
    End Sub

    ''' <summary>Covers the screen Dono (or the active window when none is given).</summary>
    Public Sub Mostrar(Optional Dono As UIElement = Nothing)
        Modulo_Animacoes.Exibir_Sobre(Me, Dono)
    End Sub

    ''' <summary>Covers Tela_Raiz, disabling Tela_Em_Si.</summary>
    Public Sub Exibir(Optional Tela_Raiz As UIElement = Nothing, Optional Tela_Em_Si As UIElement = Nothing,
                      Optional Tempo As Integer = 200)
        If Tela_Raiz Is Nothing Then
            Mostrar()
        Else
            Modulo_Animacoes.Exibir_Tela(Me, Tela_Raiz, Tela_Em_Si, True, Tempo, 0, False)
        End If
    End Sub

    Public Sub Ocultar(Optional Tempo As Integer = 200, Optional Atraso As Integer = 0,
                       Optional CallBack As Opacidade_CallBack = Nothing, Optional Habilitar As Boolean = True)
        Modulo_Animacoes.Ocultar_Tela(Me, Tempo, Atraso, Habilitar, CallBack)
    End Sub
End Class
