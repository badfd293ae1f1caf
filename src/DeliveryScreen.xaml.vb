Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Partial Public Class DeliveryScreen
    Inherits UserControl
    Implements ITela_Edicao_Local

End Class
