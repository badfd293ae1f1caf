Option Strict Off
Option Explicit On

Imports S9_Classe_Dados
Imports System.Windows.Threading
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Recursos

''' <summary>
''' Popup with no behaviour beyond JaltaRioPopup; its markup declares no content.
''' </summary>
Public Class Ajuda_Ultima_Compra
    Inherits JaltaRioControls.JaltaRioPopup

End Class
