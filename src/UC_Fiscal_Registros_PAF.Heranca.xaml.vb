Imports System.Windows.Controls
Imports System.Windows.Threading
Imports JaltaRioControls
Imports JaltaRioControls.Floatbar
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes

''' <summary>
''' Declares no members of its own; its behaviour comes from JaltaRioTela_Acoplavel.
''' </summary>
Public Class UC_Fiscal_Registros_PAF
    Inherits JaltaRioTela_Acoplavel

End Class
