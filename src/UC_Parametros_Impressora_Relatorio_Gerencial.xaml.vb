' User control that only loads its XAML layout and holds no logic.
Imports System.Windows.Threading
Imports S9_Ambiente

Public Class UC_Parametros_Impressora_Relatorio_Gerencial
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
