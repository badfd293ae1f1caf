' Holds only a reference to the parent parameters screen; the class has no other behavior.
#Region "Imports"

Imports System.Windows.Controls
Imports S9_Classes

#End Region

Public Class UC_Parametros_Filial_Impressoes

    ' Código
#Region "Classes"

    Public Property Tela_Pai As Tela_Parametros_Filial

#End Region

End Class
