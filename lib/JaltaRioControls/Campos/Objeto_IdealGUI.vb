''' <summary>
''' A control of the library a notice can point at and put the focus back on (the Objeto_Ajuda of a
''' dialog): every IJaltaRioControleBasico is one.
''' </summary>
Public Interface Objeto_IdealGUI
End Interface
