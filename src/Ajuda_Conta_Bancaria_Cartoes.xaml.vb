' Declares an empty class; no members or logic are defined here.
Imports System.Windows.Controls

Public Class Ajuda_Conta_Bancaria_Cartoes

End Class
