#Region " Imports "

Option Strict On
Option Explicit On
Option Infer On

Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Sync_Classes

#End Region

Partial Public Class UC_Contagem_Teclado

End Class
