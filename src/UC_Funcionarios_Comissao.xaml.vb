' Code-behind for the commission control; its members region is empty.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports System.Windows.Media.Animation

Public Class UC_Funcionarios_Comissao


#Region " Membros "

#End Region

End Class
