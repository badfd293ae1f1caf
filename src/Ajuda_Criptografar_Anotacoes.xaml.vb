Partial Public Class Ajuda_Criptografar_Anotacoes
    Inherits JaltaRioControls.JaltaRioPopup

End Class
