' Declares the UC_Passo_Prorrogar_Passo public class with no members of its own.
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Passo_Prorrogar_Passo

End Class
