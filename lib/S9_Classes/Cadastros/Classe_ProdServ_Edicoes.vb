Imports System.Collections.ObjectModel
Imports System.Data.Common
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' The editions of a product of the kind edition (editions screen of the product register, View_Prod_Serv_Edicao): each
''' a code of its own (the product's code and it make its full code), a name and the initial stock typed for it. The
''' list is edited (Nova_Linha_Lista, Remover_Edicao) and written in one transaction with the other dialogs
''' (ctx_S9_Dialogo_Centralizado, as IRegistro_Dialogo); one edition is written alone by Gravar_Linha.
''' </summary>
Public Class Classe_ProdServ_Edicoes
    Inherits S9Classe_Dados(Of View_Prod_Serv_Edicao)
    Implements IRegistro_Dialogo

    Private ReadOnly _Removidas As New List(Of View_Prod_Serv_Edicao)
    Private _Ordem_ProdServ As Integer
    Private _Codigo_Produto As String = ""

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Nao_Editavel(Of View_Prod_Serv_Edicao)()
    End Sub

    ''' <summary>The product whose editions these are (its code is read with it).</summary>
    Public Property Ordem_ProdServ As Integer
        Get
            Return _Ordem_ProdServ
        End Get
        Set(value As Integer)
            _Ordem_ProdServ = value
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                _Codigo_Produto = If(Contexto.Set(Of Prod_Serv)().Where(Function(P) P.Ordem = value).Select(Function(P) P.Codigo).FirstOrDefault(), "")
            End Using
        End Set
    End Property

    ''' <summary>The context the editions are read from by Seleciona_Registros.</summary>
    Public Property Cn As S9DbContext

    ''' <summary>Why the last check refused the editions ("" when it did not).</summary>
    Public Property Mensagem_Erro As String = ""

    Private ReadOnly Property Itens As IEnumerable(Of View_Prod_Serv_Edicao)
        Get
            Return Lista.Cast(Of View_Prod_Serv_Edicao)()
        End Get
    End Property

    ''' <summary>Lists the product's editions whose code or name holds the text (all when blank).</summary>
    Public Overloads Sub Pesquisar(Texto As String)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Listar(Contexto, Texto)
        End Using
    End Sub

    ''' <summary>Lists again all the product's editions, read from Cn.</summary>
    Public Sub Seleciona_Registros()
        Listar(Cn, "")
    End Sub

    Private Sub Listar(Contexto As S9DbContext, Texto As String)
        Dim Ordem = Ordem_ProdServ
        Dim Filtro = If(Texto, "").Trim()
        Dim Consulta = Contexto.Set(Of View_Prod_Serv_Edicao)().AsNoTracking().Where(Function(E) E.Ordem_Prod_Serv = Ordem)
        If Filtro <> "" Then Consulta = Consulta.Where(Function(E) E.Codigo.Contains(Filtro) OrElse E.Nome.Contains(Filtro))
        _Removidas.Clear()
        Inicia_Lista_Nao_Editavel(Consulta.OrderBy(Function(E) E.Codigo).ToList())
    End Sub

    ''' <summary>The next free code of an edition of the product (two digits at least).</summary>
    Public Shared Function Proximo_Codigo(Codigos As IEnumerable(Of String)) As String
        Dim Maior = Codigos.Select(Function(C) If(IsNumeric(C), CInt(C), 0)).DefaultIfEmpty(0).Max()
        Return (Maior + 1).ToString("00")
    End Function

    Private Function Nova_Edicao() As View_Prod_Serv_Edicao
        Dim Codigo = Proximo_Codigo(Itens.Select(Function(E) E.Codigo))
        Return New View_Prod_Serv_Edicao With {.Ordem_Prod_Serv = Ordem_ProdServ, .Codigo = Codigo, .Codigo_Completo = _Codigo_Produto & Codigo,
                                               .Codigo_Edicao_Completo = _Codigo_Produto & Codigo, .Nome = ""}
    End Function

    ''' <summary>Adds a new edition (the next code) to the list.</summary>
    Public Sub Nova_Linha_Lista()
        Lista.Add(Nova_Edicao())
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>Takes the editions out of the list (the stored ones are deleted when the list is written).</summary>
    Public Sub Remover_Edicao(Edicoes As IEnumerable(Of View_Prod_Serv_Edicao))
        For Each Edicao In Edicoes.ToList()
            Lista.Remove(Edicao)
            If Edicao.Ordem <> 0 Then _Removidas.Add(Edicao)
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>Makes each edition's name one plain line, through the screen's conversion of the typed name.</summary>
    Public Sub Planificar(Conversor As Func(Of String, String))
        For Each Edicao In Itens
            Edicao.Nome = If(Conversor Is Nothing, If(Edicao.Nome, "").Trim(), Conversor(Edicao.Nome))
        Next
    End Sub

    ''' <summary>Clears the initial stock typed in the editions (after it was put into the stock) and shows it in the grid.</summary>
    Public Sub Zerar_Estoque_Inicial(Grade As ItemsControl)
        For Each Edicao In Itens
            Edicao.Estoque_Inicial = 0
        Next
        If Grade IsNot Nothing Then Grade.Items.Refresh()
    End Sub

    ''' <summary>Starts a new edition of the product (the next code) to be typed alone.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Dim Nova = Nova_Edicao()
        Linha.Ordem_Prod_Serv = Nova.Ordem_Prod_Serv
        Linha.Codigo = Nova.Codigo
        Linha.Nome = ""
    End Sub

    ''' <summary>Writes the edition typed alone (refused blank or repeated) and lists it.</summary>
    Public Overrides Sub Gravar_Linha()
        Validar(Linha, Itens.Where(Function(E) E IsNot Linha))
        Linha.Ordem_Prod_Serv = Ordem_ProdServ
        Linha.Codigo_Completo = _Codigo_Produto & Linha.Codigo.Trim()
        Linha.Codigo_Edicao_Completo = Linha.Codigo_Completo
        MyBase.Gravar_Linha()
        If Not Lista.Contains(Linha) Then Lista.Add(Linha)
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>An edition needs a code and a name, and a code no other edition of the product has.</summary>
    Public Shared Sub Validar(Edicao As View_Prod_Serv_Edicao, Outras As IEnumerable(Of View_Prod_Serv_Edicao))
        If String.IsNullOrWhiteSpace(Edicao.Codigo) Then Throw New Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(Edicao.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        Dim Codigo = Edicao.Codigo.Trim()
        If Outras.Any(Function(E) If(E.Codigo, "").Trim() = Codigo) Then Throw New Valor_Ja_Esta_na_Lista("Edição")
    End Sub

    Public Function Consiste_Registro(Tr As DbTransaction) As Boolean Implements IRegistro_Dialogo.Consiste_Registro
        Mensagem_Erro = ""
        Try
            For Each Edicao In Itens
                Validar(Edicao, Itens.Where(Function(E) E IsNot Edicao))
            Next
            Return True
        Catch ex As Exception
            Mensagem_Erro = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the list (new, changed and removed editions) in the transaction, and the initial stock typed for editions
    ''' of a product that controls stock as an entry movement of the current branch.
    ''' </summary>
    Public Function Grava_Registro(enTr As DbTransaction, Criar_Exclusao_Historico As Boolean) As Boolean Implements IRegistro_Dialogo.Grava_Registro
        Using Contexto As New S9DbContext(enTr.Connection, False)
            Contexto.Database.UseTransaction(enTr)
            Dim Produto = Contexto.Set(Of Prod_Serv)().AsNoTracking().FirstOrDefault(Function(P) P.Ordem = _Ordem_ProdServ)
            For Each Edicao In Itens
                Edicao.Ordem_Prod_Serv = _Ordem_ProdServ
                Edicao.Codigo_Completo = _Codigo_Produto & Edicao.Codigo.Trim()
                Edicao.Codigo_Edicao_Completo = Edicao.Codigo_Completo
                Contexto.Entry(Edicao).State = If(Edicao.Ordem = 0, Data.Entity.EntityState.Added, Data.Entity.EntityState.Modified)
            Next
            For Each Edicao In _Removidas
                Contexto.Entry(Edicao).State = Data.Entity.EntityState.Deleted
            Next
            Contexto.SaveChanges()
            Dim Com_Estoque = Itens.Where(Function(E) E.Estoque_Inicial > 0).ToList()
            If Produto IsNot Nothing AndAlso Produto.Controla_Estoque AndAlso Com_Estoque.Count > 0 Then
                Dim Movimento As New Movimento With {.Ordem_Filial = Ambiente.Filial_Atual.Instancia.Ordem, .Data = Date.Today, .Efetivado_Estoque = True,
                                                     .Entrada_Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada)),
                                                     .Observacao = "Estoque inicial das edições"}
                Contexto.Set(Of Movimento)().Add(Movimento)
                Contexto.SaveChanges()
                Contexto.Set(Of View_Movimento_Pesquisa)().Add(View_Movimento_Pesquisa.Do_Movimento(Movimento))
                For Each Edicao In Com_Estoque
                    Contexto.Set(Of View_Movimento_Prod_Serv)().Add(New View_Movimento_Prod_Serv With {
                        .Ordem_Movimento = Movimento.Ordem, .Ordem_Prod_Serv = Produto.Ordem, .Codigo = Edicao.Codigo_Completo, .Nome = Produto.Nome,
                        .Tipo = Produto.Tipo, .Ordem_Edicao = Edicao.Ordem, .Codigo_Edicao = Edicao.Codigo, .Nome_Edicao = Edicao.Nome,
                        .Quantidade = Edicao.Estoque_Inicial, .Estoque_Efetivado = Edicao.Estoque_Inicial})
                Next
                Contexto.SaveChanges()
            End If
        End Using
        _Removidas.Clear()
        Return True
    End Function

End Class
