Imports System.Windows
Imports S9_Classe_Dados

''' <summary>
''' Interaction logic for Ajuda_Entrada_Doc_Fiscal_Entrada.xaml
''' </summary>
Partial Public Class Ajuda_Entrada_Doc_Fiscal_Entrada
    ''' <summary>
    ''' InitializeComponent loads the markup that names this class as its x:Class.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()

    End Sub
End Class
