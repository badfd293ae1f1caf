''' <summary>Whether the movement found has its stock and its finance effected.</summary>
Public Class UC_Movimento_Juncao_Efetivado

    Public Shared ReadOnly Controlador_MovimentoProperty As DependencyProperty =
        DependencyProperty.Register("Controlador_Movimento", GetType(S9_Classes.Classe_Movimento), GetType(UC_Movimento_Juncao_Efetivado))

    ''' <summary>The controller of the movements searched, whose data the panel shows.</summary>
    Public Property Controlador_Movimento As S9_Classes.Classe_Movimento
        Get
            Return CType(GetValue(Controlador_MovimentoProperty), S9_Classes.Classe_Movimento)
        End Get
        Set(value As S9_Classes.Classe_Movimento)
            SetValue(Controlador_MovimentoProperty, value)
        End Set
    End Property

End Class
