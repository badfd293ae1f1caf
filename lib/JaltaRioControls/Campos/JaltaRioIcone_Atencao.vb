Imports System.Windows.Media.Animation

''' <summary>Ícone de atenção ao lado de um campo; Piscar chama o olhar do usuário para ele.</summary>
Public Class JaltaRioIcone_Atencao
    Inherits ContentControl

    ''' <summary>Mostra o ícone e o faz piscar três vezes.</summary>
    Public Sub Piscar()
        Visibility = Visibility.Visible
        Dim Animacao As New DoubleAnimation(1, 0.2, TimeSpan.FromMilliseconds(250)) With {.AutoReverse = True, .RepeatBehavior = New RepeatBehavior(3)}
        BeginAnimation(OpacityProperty, Animacao)
    End Sub

End Class
