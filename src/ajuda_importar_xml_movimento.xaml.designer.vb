Option Strict Off
Option Explicit On

Partial Public Class Ajuda_Importar_Xml_Movimento
    Inherits Global.JaltaRioControls.JaltaRioPopup
    
End Class
