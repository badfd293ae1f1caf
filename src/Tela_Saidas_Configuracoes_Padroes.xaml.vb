' Declares the class with no fields, methods or handlers of its own.
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRioControls
Public Class Tela_Saidas_Configuracoes_Padroes

End Class
