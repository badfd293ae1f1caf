Option Strict Off
Option Explicit On

Partial Public Class UC_Movimento_Entradas_Faixa_Pequena
    Inherits Global.System.Windows.Controls.UserControl
    
End Class
