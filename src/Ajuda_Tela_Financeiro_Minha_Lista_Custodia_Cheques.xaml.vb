' Empty popup class that inherits all its behavior from JaltaRioPopup.
Imports JaltaRioControls

Public Class Ajuda_Tela_Financeiro_Minha_Lista_Custodia_Cheques
    Inherits JaltaRioPopup

End Class
