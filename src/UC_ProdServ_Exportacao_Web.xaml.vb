Imports System.Windows.Controls

''' <summary>
''' Interaction logic for UC_ProdServ_Exportacao_Web.xaml
''' </summary>
Partial Public Class ExportWebControl
    Inherits UserControl

End Class
