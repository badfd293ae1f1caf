Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls

''' <summary>
''' Empty popup that adds no members of its own to JaltaRioPopup.
''' </summary>
Public Class Ajuda_Relatorio_NFCe_Emitidas
    Inherits JaltaRioPopup

End Class
