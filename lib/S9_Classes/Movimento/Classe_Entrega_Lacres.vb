Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The seals of a delivery volume (table Movimento_Entrega_Volumes_Lacres): listed with the volume,
''' one added or changed at a time, removed from the list and written (Gravar_Lista_Concluido).
''' </summary>
Public Class Classe_Entrega_Lacres
    Inherits S9Classe_Dados(Of Movimento_Entrega_Volumes_Lacres)

    Private _Ordem_Volume As Integer

    Public Event Gravar_Lista_Concluido()

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Lists the seals of the volume.</summary>
    Public Overloads Sub Pesquisar(Ordem_Volume As Integer)
        _Ordem_Volume = Ordem_Volume
        Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem_Volume = _Ordem_Volume
        Return Contexto_Pesquisa.Set(Of Movimento_Entrega_Volumes_Lacres)().Where(Function(L) L.Ordem_Movimento_Entrega_Volumes = Ordem_Volume).OrderBy(Function(L) L.Numero_Lacre)
    End Function

    ''' <summary>A seal must have its number, not already among the volume's seals.</summary>
    Public Sub Validar_Linha()
        Validar(Linha, Lista.Cast(Of Movimento_Entrega_Volumes_Lacres)())
    End Sub

    Public Shared Sub Validar(Lacre As Movimento_Entrega_Volumes_Lacres, Lacres_Volume As IEnumerable(Of Movimento_Entrega_Volumes_Lacres))
        Dim Numero = If(Lacre.Numero_Lacre, "").Trim
        If Numero = "" Then Throw New Campo_Obrigatorio_Branco("N° do Lacre", "Informe o número do lacre.")
        If Lacres_Volume.Any(Function(L) L IsNot Lacre AndAlso L.Ordem <> Lacre.Ordem AndAlso String.Equals(If(L.Numero_Lacre, "").Trim, Numero, StringComparison.OrdinalIgnoreCase)) Then
            Throw New Campo_Incorreto("N° do Lacre", "O volume já possui o lacre " & Numero & ".")
        End If
    End Sub

    ''' <summary>Writes the list of seals as it stands (seals taken out of it are deleted).</summary>
    Public Sub Gravar_Lista()
        Dim Ficam = Lista.Cast(Of Movimento_Entrega_Volumes_Lacres)().Select(Function(L) L.Ordem).ToList()
        Dim Ordem_Volume = _Ordem_Volume
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Conjunto = Contexto.Set(Of Movimento_Entrega_Volumes_Lacres)()
            Conjunto.RemoveRange(Conjunto.Where(Function(L) L.Ordem_Movimento_Entrega_Volumes = Ordem_Volume AndAlso Not Ficam.Contains(L.Ordem)).ToList())
            Contexto.SaveChanges()
        End Using
        RaiseEvent Gravar_Lista_Concluido()
    End Sub

End Class
