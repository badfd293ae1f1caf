Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

''' <summary>
''' Settings screen whose slider lists the general, booklet and shipment-label sections.
''' </summary>
Public Class Tela_Saidas_Configuracoes_Impressao

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
End Class
