' Declares an empty class; this code defines no members or logic.
Imports System.Windows.Controls

Public Class Ajuda_Dias_Para_Pagar

End Class
