Imports System.Windows.Controls
Imports JaltaRioControls

''' <summary>
''' Interaction logic for UC_Documento_Manutencao_Resumo.xaml
''' </summary>
Partial Public Class UC_Documento_Manutencao_Resumo
    Inherits UserControl

    ''' <summary>
    ''' Only builds the XAML tree. No handlers are attached in this class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
