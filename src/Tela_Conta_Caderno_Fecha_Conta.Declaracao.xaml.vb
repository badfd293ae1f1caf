Imports S9_Telas.UC_XML

Partial Public Class Tela_Conta_Caderno_Fecha_Conta

End Class
