Imports System.Windows

''' <summary>
''' The animations a screen creates as an object (New Animacoes) to fade one of its icons in or out; also holds
''' the callback and transition types the show/hide routines take. Exibir and Ocultar on it are extensions
''' (Animacoes_Extensoes), so that screens importing this class keep reaching Dialogo.Exibir by its bare name.
''' </summary>
Partial Public Class Animacoes

    ''' <summary>Fades Elemento from De (-1: its current opacity) to Para; see JaltaRio_Funcoes.Opacidade.</summary>
    Public Sub Animar_Opacidade(Elemento As UIElement, Optional De As Double = -1, Optional Para As Double = 1,
                                Optional Tempo As Integer = 200, Optional Atraso As Integer = 0,
                                Optional callback As Opacidade_CallBack = Nothing, Optional Alterar_Visibilidade As Boolean = False)
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Elemento, De, Para, Tempo, Atraso,
                                                    If(callback Is Nothing, Nothing, New JaltaRio_Funcoes.Opacidade_CallBack(Sub() callback())),
                                                    Alterar_Visibilidade)
    End Sub

End Class
