' Declares the panel class as implementing INotifyPropertyChanged so bindings can observe its
' properties.
Imports S9_Classes
Imports S9_Funcoes
Imports System.ComponentModel

Public Class UC_Passo_Ligacao_Visita
    Implements INotifyPropertyChanged



#Region "Operações Auxiliares"

#End Region

End Class
