Imports S9_Classes
Imports S9_Funcoes
Imports System.ComponentModel

Public Class UC_Passo_Ligacao_Visita
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Required by INotifyPropertyChanged so WPF bindings can observe this control.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


#Region "Operações Auxiliares"

#End Region

End Class
