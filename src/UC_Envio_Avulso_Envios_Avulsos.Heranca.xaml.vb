' WPF user control that declares no members of its own here.
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Public Class UC_Envio_Avulso_Envios_Avulsos
    Inherits UserControl

End Class
