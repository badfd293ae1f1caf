Imports System.ComponentModel
Imports JaltaRioControls

Partial Public Class TelaProcessosAcoplavel
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
End Class
