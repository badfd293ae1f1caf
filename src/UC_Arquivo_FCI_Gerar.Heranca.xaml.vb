Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes
''' <summary>
''' Control for generating FCI tax content files, a plain UserControl.
''' </summary>
Partial Public Class UC_Arquivo_FCI_Gerar
    Inherits UserControl

End Class
