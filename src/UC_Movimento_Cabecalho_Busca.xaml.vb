''' <summary>The header of a search of movements: the movement found (its sequence and date) and how many the search found.</summary>
Public Class UC_Movimento_Cabecalho_Busca

    Public Shared ReadOnly Controlador_MovimentoProperty As DependencyProperty =
        DependencyProperty.Register("Controlador_Movimento", GetType(S9_Classes.Classe_Movimento), GetType(UC_Movimento_Cabecalho_Busca))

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
