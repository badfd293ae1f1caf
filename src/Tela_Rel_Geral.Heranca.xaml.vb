' Gives Tela_Rel_Geral the JaltaRioTela_Acoplavel base and INotifyPropertyChanged.
Imports System.ComponentModel

Public Class Tela_Rel_Geral
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged


End Class
