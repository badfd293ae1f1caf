Imports S9_Classes
Imports S9_Funcoes
Partial Public Class EditFolderScreen
    Inherits System.Windows.Controls.UserControl

 
End Class
