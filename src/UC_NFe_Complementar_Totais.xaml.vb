' Declares an empty class for this XAML view, adding no members or behaviour.
#Region "Imports"

Imports System.Printing
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Sync_Classes

#End Region

Public Class UC_NFe_Complementar_Totais
End Class
