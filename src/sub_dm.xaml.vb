Imports System.Windows.Controls

Partial Public Class MinhaListaV2View
#Region "MinhaListaV2View"
    Inherits UserControl
#End Region
End Class
