Imports System.Windows.Controls

''' <summary>
''' Lógica interna para Tela_Aviso_Contingencia_Movimento.xaml
''' </summary>
Partial Public Class Tela_Aviso_Contingencia_Movimento
    Inherits UserControl
#Region "Contrutores"
    ''' <summary>
    ''' Only loads the XAML; the control has no behaviour of its own.
    ''' </summary>
    Public Sub New()
        ' Esta chamada é exigida pelo Designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada inicializar-Componente().

    End Sub
#End Region


End Class
