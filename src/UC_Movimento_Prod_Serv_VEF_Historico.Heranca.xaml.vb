' Makes UC_Movimento_Prod_Serv_VEF_Historico a WPF UserControl implementing INotifyPropertyChanged
' for data binding; no members are declared here.
Imports System.Windows.Controls
Imports System.ComponentModel
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Controles
Imports JaltaRioControls

Public Class UC_Movimento_Prod_Serv_VEF_Historico
    Inherits UserControl
    Implements INotifyPropertyChanged

End Class
