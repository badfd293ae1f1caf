Imports System.Data.Common

''' <summary>
''' The records an open dialog holds to be written (ctx_S9_Dialogo_Centralizado writes every dialog registered in one
''' transaction): Consiste_Registro checks them, Grava_Registro writes them; both in the transaction given.
''' </summary>
Public Interface IRegistro_Dialogo

    Function Consiste_Registro(Tr As DbTransaction) As Boolean

    Function Grava_Registro(enTr As DbTransaction, Criar_Exclusao_Historico As Boolean) As Boolean

End Interface
