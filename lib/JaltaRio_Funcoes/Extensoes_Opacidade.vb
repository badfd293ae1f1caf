Imports System.Runtime.CompilerServices
Imports System.Windows

''' <summary>
''' Shows (fade to 1) or hides (fade to 0) an element; see Opacidade.Animar_Opacidade.
''' </summary>
Public Module Extensoes_Opacidade

    <Extension()>
    Public Sub Exibir(Elemento As UIElement, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Opacidade.Animar_Opacidade(Elemento, -1, 1, Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

    <Extension()>
    Public Sub Ocultar(Elemento As UIElement, Optional Tempo As Integer = 200, Optional Atraso As Integer = 0, Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = True)
        Opacidade.Animar_Opacidade(Elemento, -1, 0, Tempo, Atraso, callback, Alterar_Visibilidade)
    End Sub

End Module
