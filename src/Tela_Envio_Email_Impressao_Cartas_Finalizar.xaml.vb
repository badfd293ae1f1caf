Imports LanteDor.DirtyChecker
Imports S9_Classes

Partial Public Class UC_Envio_Email_Impressao_Cartas_Finalizar
    Inherits System.Windows.Controls.UserControl

End Class
