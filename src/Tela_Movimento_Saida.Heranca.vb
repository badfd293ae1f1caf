Imports S9_Classes


Partial Public Class Tela_Movimento_Saida
    Inherits MovementScreenBase
    Implements ITEF_Envio_Nota

End Class
