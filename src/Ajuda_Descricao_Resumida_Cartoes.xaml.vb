' Declares an empty class, adding no members or behavior in code.
Imports System.Windows.Controls

Public Class Ajuda_Descricao_Resumida_Cartoes

End Class
