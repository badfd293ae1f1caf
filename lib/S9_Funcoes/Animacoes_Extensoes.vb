Imports System.Runtime.CompilerServices
Imports System.Windows

''' <summary>Shows (fade to 1) or hides (fade to 0) an element through an Animacoes object.</summary>
Public Module Animacoes_Extensoes

    <Extension()>
    Public Sub Exibir(Animar As Animacoes, Elemento As UIElement)
        Animar.Animar_Opacidade(Elemento, -1, 1, 200, 0, Nothing, True)
    End Sub

    <Extension()>
    Public Sub Ocultar(Animar As Animacoes, Elemento As UIElement)
        Animar.Animar_Opacidade(Elemento, -1, 0, 200, 0, Nothing, True)
    End Sub

End Module
