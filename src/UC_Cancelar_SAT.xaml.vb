' Code-behind for a WPF user control; it adds nothing beyond UserControl.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Windows.Controls
Imports JaltaRioControls

Public Class UC_Cancelar_SAT
    Inherits UserControl


End Class
