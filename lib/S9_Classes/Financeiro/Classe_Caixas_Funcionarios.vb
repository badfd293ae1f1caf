Imports System.Collections.ObjectModel
Imports S9_Classe_Dados

''' <summary>
''' The employees allowed one operation on a cash register (sell, undo a sale, move cash, transfer): rows T of the
''' register (Ordem_Caixa) with the employee's Ordem, code and name, kept in the register's context so that the
''' register's Gravar_Linha writes them.
''' </summary>
Public Class Classe_Caixas_Funcionarios(Of T As {Class, New})

    Private ReadOnly _Contexto As Func(Of S9DbContext)
    Public ReadOnly Property Lista As New ObservableCollection(Of T)
    ''' <summary>The field the rows name their employee by: the code, or the Ordem where the row holds no code (transfer).</summary>
    Private Shared ReadOnly Campo_Funcionario As String = If(GetType(T).GetProperty("Codigo_Funcionario") Is Nothing, "Ordem_Funcionario", "Codigo_Funcionario")

    Public Sub New(Contexto As Func(Of S9DbContext))
        _Contexto = Contexto
    End Sub

    ''' <summary>Reads the employees of register Ordem_Caixa (none for a new register).</summary>
    Public Sub Carregar(Ordem_Caixa As Integer)
        Lista.Clear()
        If Ordem_Caixa = 0 Then Exit Sub
        For Each Linha In _Contexto().Set(Of T)().ToList().Where(Function(L) CInt(CObj(L).Ordem_Caixa) = Ordem_Caixa)
            Lista.Add(Linha)
        Next
    End Sub

    ''' <summary>Adds the employees chosen (Funcionarios rows) that are not in the list yet.</summary>
    Public Sub Adiciona_Funcionarios(Funcionarios As IEnumerable)
        For Each Funcionario As Object In Funcionarios
            Dim Codigo = CStr(Funcionario.Codigo)
            Dim Chave = If(Campo_Funcionario = "Codigo_Funcionario", Codigo, CStr(Funcionario.Ordem))
            If Lista.Any(Function(L) CStr(CallByName(L, Campo_Funcionario, CallType.Get)) = Chave) Then Continue For
            Dim Novo As Object = New T
            Novo.Ordem_Funcionario = CInt(Funcionario.Ordem)
            If Campo_Funcionario = "Codigo_Funcionario" Then Novo.Codigo_Funcionario = Codigo
            Novo.Nome_Funcionario = CStr(Funcionario.Nome)
            _Contexto().Set(Of T)().Add(DirectCast(Novo, T))
            Lista.Add(DirectCast(Novo, T))
        Next
    End Sub

    ''' <summary>Takes the employee of code Codigo (of Ordem Codigo where the rows hold no code) out of the list.</summary>
    Public Sub Remove_Funcionario(Codigo As Object)
        For Each Linha In Lista.Where(Function(L) CStr(CallByName(L, Campo_Funcionario, CallType.Get)) = CStr(Codigo)).ToList()
            Lista.Remove(Linha)
            Dim Entrada = _Contexto().Entry(Linha)
            If Entrada.State = Data.Entity.EntityState.Added Then
                Entrada.State = Data.Entity.EntityState.Detached
            Else
                _Contexto().Set(Of T)().Remove(Linha)
            End If
        Next
    End Sub

    ''' <summary>Ties the rows to register Ordem_Caixa (a new register gets its Ordem when first written).</summary>
    Public Sub Definir_Caixa(Ordem_Caixa As Integer)
        For Each Linha As Object In Lista
            Linha.Ordem_Caixa = Ordem_Caixa
        Next
    End Sub

End Class
