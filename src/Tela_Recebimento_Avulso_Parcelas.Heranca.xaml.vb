Imports System.Windows.Controls

''' <summary>
''' This class has no members of its own and only derives from UserControl.
''' </summary>
Partial Public Class Tela_Recebimento_Avulso_Parcelas
    Inherits UserControl

End Class
