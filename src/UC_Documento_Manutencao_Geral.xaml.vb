Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados

''' <summary>
''' Interaction logic for UC_Documento_Manutenca_Geral.xaml
''' </summary>
Partial Public Class UC_Documento_Manutenca_Geral
    Inherits UserControl

    ''' <summary>
    ''' Only builds the XAML tree. No handlers are attached in this class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
