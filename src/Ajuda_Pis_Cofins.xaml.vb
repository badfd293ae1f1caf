Imports System.Windows.Controls.Primitives

''' <summary>
''' Name differs from its markup's name but must match the x:Class "S9_Telas.Ajuda_Pis_Cofins_Tela".
''' </summary>
Public Class Ajuda_Pis_Cofins_Tela

End Class
