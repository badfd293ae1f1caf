Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Media
Imports JaltaRioControls

' In the global namespace so that every screen finds it without an Imports line.
Namespace Global

''' <summary>
''' Fechar(Perguntar) of the dockable screens as they call it (Fechar(False): close without asking), until
''' JaltaRioTela_Acoplavel has it itself.
''' </summary>
Public Module Extensoes_Tela_Acoplavel

    ''' <summary>Closes the screen; Perguntar: as its header's close button does, so Antes_Fechar may cancel.</summary>
    <Extension>
    Public Sub Fechar(Tela As JaltaRioTela_Acoplavel, Perguntar As Boolean)
        Dim Cabecalho = If(Perguntar, Localiza_Cabecalho(Tela), Nothing)
        If Cabecalho IsNot Nothing Then
            Cabecalho.Fechar()
        Else
            Tela.Fechar()
        End If
    End Sub

    Private Function Localiza_Cabecalho(Elemento As DependencyObject) As JaltaRioCabecalho
        For i = 0 To VisualTreeHelper.GetChildrenCount(Elemento) - 1
            Dim Filho = VisualTreeHelper.GetChild(Elemento, i)
            If TypeOf Filho Is JaltaRioCabecalho Then Return DirectCast(Filho, JaltaRioCabecalho)
            If TypeOf Filho Is JaltaRioTela_Acoplavel Then Continue For
            Dim Achado = Localiza_Cabecalho(Filho)
            If Achado IsNot Nothing Then Return Achado
        Next
        Return Nothing
    End Function

End Module

End Namespace
