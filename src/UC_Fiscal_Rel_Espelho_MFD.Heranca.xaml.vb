Imports System.Windows.Threading
Imports JaltaRioControls
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Excecao
''' <summary>
''' Declares no members of its own; its behaviour comes from JaltaRioTela_Acoplavel.
''' </summary>
Public Class UC_Fiscal_Rel_Espelho_MFD
    Inherits JaltaRioTela_Acoplavel

End Class
