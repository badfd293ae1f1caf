Imports System.Windows.Controls
Imports JaltaRioControls

Partial Public Class AccountsSearchScreen
    Inherits UserControl

#Region "Controles"

#End Region

End Class
