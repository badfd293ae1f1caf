' Gives Tela_Rel_Cli_For_Normal the JaltaRioTela_Acoplavel base and INotifyPropertyChanged.
Imports System.ComponentModel

Public Class Tela_Rel_Cli_For_Normal
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

#Region "Propriedades"


#End Region
End Class
