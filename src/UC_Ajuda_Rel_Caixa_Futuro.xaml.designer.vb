Option Strict On
Option Explicit On


Partial Public Class UC_Ajuda_Rel_Caixa_Futuro
End Class
