Option Strict Off
Option Explicit On

Partial Public Class UC_Movimento_Entradas_Faixa_Grande
    Inherits Global.System.Windows.Controls.UserControl
    
End Class
