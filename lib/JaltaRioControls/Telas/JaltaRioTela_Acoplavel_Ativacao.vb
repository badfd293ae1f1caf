Partial Public Class JaltaRioTela_Acoplavel

    ''' <summary>What Ativou carries (the screen itself is the sender).</summary>
    Public Class ActivationEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>What Desativou carries (the screen itself is the sender).</summary>
    Public Class DeactivationEventArgs
        Inherits EventArgs
    End Class

End Class
