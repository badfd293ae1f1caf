Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The font size of each line of a thermal label layout (table Layout_Impressao_Linhas_Etiqueta).
''' </summary>
Public Class Classe_Layout_Impressao_Linhas_Etiqueta
    Inherits S9Classe_Dados(Of Layout_Impressao_Linhas_Etiqueta)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Lists the lines of the layout of that Ordem, by line number.</summary>
    Public Sub Pesquisa_Campos(Ordem_Layout_Impressao As Integer)
        Executa_Pesquisa(Contexto_Lista.Set(Of Layout_Impressao_Linhas_Etiqueta)().
                         Where(Function(L) L.Ordem_Layout_Impressao = Ordem_Layout_Impressao).
                         OrderBy(Function(L) L.Linha), 1, Atualizar:=True)
    End Sub

    ''' <summary>Deletes the line's font from the layout and from the list shown.</summary>
    Public Sub Remover_Item(Item As Layout_Impressao_Linhas_Etiqueta)
        If Item Is Nothing Then Exit Sub
        If Item.Ordem <> 0 Then
            Dim Ordem = Item.Ordem
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Contexto.Set(Of Layout_Impressao_Linhas_Etiqueta)().RemoveRange(Contexto.Set(Of Layout_Impressao_Linhas_Etiqueta)().Where(Function(L) L.Ordem = Ordem))
                Contexto.SaveChanges()
            End Using
        End If
        If Lista IsNot Nothing AndAlso Lista.Contains(Item) Then
            Dim Restantes = Lista.Cast(Of Layout_Impressao_Linhas_Etiqueta)().Where(Function(L) L IsNot Item).ToList()
            Inicia_Lista_Nao_Editavel(Restantes)
        End If
        If Linha Is Item Then Linha = Nothing
    End Sub

    ''' <summary>The line number and the size are required.</summary>
    Public Sub Valida_Campos()
        If Linha Is Nothing OrElse Linha.Linha <= 0 Then Throw New Campo_Obrigatorio_Branco("Linha")
        If String.IsNullOrWhiteSpace(Linha.Tamanho) Then Throw New Campo_Obrigatorio_Branco("Tamanho")
    End Sub

End Class
