Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
