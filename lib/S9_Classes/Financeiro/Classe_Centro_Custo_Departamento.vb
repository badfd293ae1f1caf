Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The split of a cost centre among departments (rows View_Centro_Custo_Departamento of the centre): an editable
''' list in which a department added is inserted and one removed is deleted when the list is written.
''' </summary>
Public Class Classe_Centro_Custo_Departamento
    Inherits S9Classe_Dados(Of View_Centro_Custo_Departamento)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Reads the departments of cost centre Ordem_Centro_Custo (none for a centre not written yet).</summary>
    Public Overloads Sub Pesquisar(Ordem_Centro_Custo As Integer)
        Contexto_Lista = Nothing
        Dim Lidos As New List(Of View_Centro_Custo_Departamento)
        If Ordem_Centro_Custo <> 0 Then
            Lidos = Contexto_Lista.Set(Of View_Centro_Custo_Departamento)().Where(Function(D) D.Ordem_Centro_Custo = Ordem_Centro_Custo).ToList()
        End If
        Inicia_Lista_Editavel(GetType(View_Centro_Custo_Departamento))
        For Each Departamento In Lidos.OrderBy(Function(D) D.Nome_Departamento)
            Lista.Add(Departamento)
        Next
    End Sub

    ''' <summary>Takes out of the list the department row whose Ordem is Ordem (deleted when the list is written).</summary>
    Public Sub Remove_Departamento(Ordem As Integer)
        If Lista Is Nothing Then Exit Sub
        Dim Linha_Remover = Lista.Cast(Of View_Centro_Custo_Departamento)().FirstOrDefault(Function(D) D.Ordem = Ordem)
        If Linha_Remover IsNot Nothing Then Lista.Remove(Linha_Remover)
    End Sub

    ''' <summary>Ties the rows to cost centre Ordem_Centro_Custo and writes the list.</summary>
    Public Sub Gravar_Departamentos(Ordem_Centro_Custo As Integer)
        If Lista Is Nothing Then Exit Sub
        For Each Departamento As View_Centro_Custo_Departamento In Lista
            Departamento.Ordem_Centro_Custo = Ordem_Centro_Custo
        Next
        Gravar_Lista_Sync()
    End Sub

End Class
