' Declares the class with an empty body, so it adds no members or event handlers of its own.
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Recursos

Public Class UC_Financeiro_Lancamento_Credito_Empresa_Cliente_Cheque
End Class
