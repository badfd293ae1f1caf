Imports System.Windows.Threading

''' <summary>
''' Empty subclass: behaviour and content come only from JaltaRioPopup.
''' </summary>
Public Class Ajuda_Nao_Conferido_Expedicao

    Inherits JaltaRioControls.JaltaRioPopup
End Class
