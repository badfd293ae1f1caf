''' <summary>
''' Help popup for the state operation field, opened from UC_Parametros_Filial_Fiscais.
''' </summary>
Public Class Ajuda_Operacao_Estadual_Fiscal
    Inherits JaltaRioControls.JaltaRioPopup

End Class
