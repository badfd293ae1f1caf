' Declares the class with an empty body and no members of its own.
Imports System.Windows
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRioControls
Imports System.Windows.Controls

Public Class UC_Saidas_Configuracoes_Impressao_Geral

End Class
