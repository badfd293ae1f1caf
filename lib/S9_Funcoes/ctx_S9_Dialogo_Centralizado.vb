Imports System.Data.Common
Imports S9_Ambiente

''' <summary>
''' Writes, in one transaction of its own connection (Cn), the records of the dialogs registered (Registrar: a dialog's
''' controller with records to write, e.g. the editions of a product): Inicializa_Dialogos takes the dialogs registered,
''' Controlador_Dialogos checks (Consiste_Registro) and writes (Grava_Registro) them all; a dialog written leaves the
''' register. Disposing closes the connection.
''' </summary>
Public Class ctx_S9_Dialogo_Centralizado
    Implements IRegistro_Dialogo, IDisposable

    Private Shared ReadOnly _Registrados As New List(Of IRegistro_Dialogo)
    Private ReadOnly _Dialogos As New List(Of IRegistro_Dialogo)

    ''' <summary>Puts a dialog's records to be written by the next ctx_S9_Dialogo_Centralizado (once).</summary>
    Public Shared Sub Registrar(Dialogo As IRegistro_Dialogo)
        SyncLock _Registrados
            If Not _Registrados.Contains(Dialogo) Then _Registrados.Add(Dialogo)
        End SyncLock
    End Sub

    ''' <summary>Takes a dialog out of the register (its records were written or dropped).</summary>
    Public Shared Sub Retirar(Dialogo As IRegistro_Dialogo)
        SyncLock _Registrados
            _Registrados.Remove(Dialogo)
        End SyncLock
    End Sub

    Public Sub New()
        Cn = New SqlClient.SqlConnection(Ambiente.Banco_Dados.Conexao_Shop9)
        Cn.Open()
    End Sub

    ''' <summary>The connection the records are written on (its transactions: Cn.BeginTransaction).</summary>
    Public ReadOnly Property Cn As DbConnection

    ''' <summary>Takes the dialogs registered now.</summary>
    Public Sub Inicializa_Dialogos()
        SyncLock _Registrados
            _Dialogos.Clear()
            _Dialogos.AddRange(_Registrados)
        End SyncLock
    End Sub

    ''' <summary>The dialogs taken, checked and written together.</summary>
    Public ReadOnly Property Controlador_Dialogos As IRegistro_Dialogo
        Get
            Return Me
        End Get
    End Property

    Public Function Consiste_Registro(Tr As DbTransaction) As Boolean Implements IRegistro_Dialogo.Consiste_Registro
        Return _Dialogos.All(Function(D) D.Consiste_Registro(Tr))
    End Function

    Public Function Grava_Registro(enTr As DbTransaction, Criar_Exclusao_Historico As Boolean) As Boolean Implements IRegistro_Dialogo.Grava_Registro
        For Each Dialogo In _Dialogos
            If Not Dialogo.Grava_Registro(enTr, Criar_Exclusao_Historico) Then Return False
        Next
        For Each Dialogo In _Dialogos
            Retirar(Dialogo)
        Next
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Cn.Dispose()
    End Sub

End Class
