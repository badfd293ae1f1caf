Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The export data of an item of a movement (table Movimento_Prod_Serv_Exportacao, one row per
''' drawback act or export registration): listed, added, changed and removed from the item's export
''' information panel.
''' </summary>
Public Class Classe_Movimento_Prod_Serv_Exportacao
    Inherits S9Classe_Dados(Of Movimento_Prod_Serv_Exportacao)

    Private ReadOnly _Ordem_Movimento_Prod_Serv As Integer

    Public Sub New(Ordem_Movimento_Prod_Serv As Integer)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Ordem_Movimento_Prod_Serv = Ordem_Movimento_Prod_Serv
    End Sub

    ''' <summary>The export data of the item (Pesquisar lists them).</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem_Item = _Ordem_Movimento_Prod_Serv
        Return Contexto_Pesquisa.Set(Of Movimento_Prod_Serv_Exportacao)().Where(Function(E) E.Ordem_Movimento_Prod_Serv = Ordem_Item).OrderBy(Function(E) E.Ordem)
    End Function

    ''' <summary>New export data of the item.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Movimento_Prod_Serv = _Ordem_Movimento_Prod_Serv
    End Sub

    ''' <summary>Checks and writes the export data.</summary>
    Public Overrides Sub Gravar_Linha()
        Validar(Linha)
        Linha.Ordem_Movimento_Prod_Serv = _Ordem_Movimento_Prod_Serv
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Removes the export data given and lists what is left.</summary>
    Public Sub Remover_Detalhe(Detalhes As IEnumerable(Of Movimento_Prod_Serv_Exportacao))
        Dim Ordens = Detalhes.Select(Function(D) D.Ordem).ToList()
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Conjunto = Contexto.Set(Of Movimento_Prod_Serv_Exportacao)()
            Conjunto.RemoveRange(Conjunto.Where(Function(E) Ordens.Contains(E.Ordem)).ToList())
            Contexto.SaveChanges()
        End Using
        Pesquisar()
    End Sub

    ''' <summary>
    ''' Export data needs a drawback act or an indirect export (registration number, the exporting
    ''' note's 44-digit key and the quantity exported, all three).
    ''' </summary>
    Public Shared Sub Validar(Detalhe As Movimento_Prod_Serv_Exportacao)
        Dim Numero = If(Detalhe.Numero_Registro_Exportacao, "").Trim
        Dim Chave = If(Detalhe.Chave_NFe, "").Trim
        Dim Indireta = Numero <> "" OrElse Chave <> "" OrElse Detalhe.Quantidade_Exportada <> 0
        If Not Indireta AndAlso String.IsNullOrWhiteSpace(Detalhe.Ato_Concessao) Then
            Throw New Campo_Obrigatorio_Branco("Drawback", "Informe o drawback ou os dados da exportação indireta.")
        End If
        If Not Indireta Then Exit Sub
        If Numero = "" Then Throw New Campo_Obrigatorio_Branco("Número", "Informe o número do registro de exportação.")
        If Chave = "" Then Throw New Campo_Obrigatorio_Branco("Chave da NF-e", "Informe a chave da NF-e de exportação.")
        If Chave.Length <> 44 OrElse Not Chave.All(Function(C) Char.IsDigit(C)) Then
            Throw New Campo_Incorreto("Chave da NF-e", "A chave da NF-e deve ter 44 dígitos.")
        End If
        If Detalhe.Quantidade_Exportada <= 0 Then Throw New Campo_Obrigatorio_Branco("Qtde. Exportada", "Informe a quantidade exportada.")
    End Sub

End Class
