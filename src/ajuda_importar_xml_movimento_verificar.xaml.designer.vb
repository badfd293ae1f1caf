Option Strict Off
Option Explicit On

Partial Public Class Ajuda_Importar_Xml_Movimento_Verificar
    Inherits Global.JaltaRioControls.JaltaRioPopup
    
End Class
