' Gives Tela_Rel_Cotacoes the JaltaRioTela_Acoplavel base and INotifyPropertyChanged.
Imports System.ComponentModel

Public Class Tela_Rel_Cotacoes
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged


End Class
