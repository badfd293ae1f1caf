Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The initial stock of a product in the current branch (the initial stock screen of the product register): the lines
''' typed (Linha_Tipo, put into Lista_Tipos by Colocar_Linha_Lista) or the series read from a spreadsheet
''' (Importar_Series_Arquivo) are effected as an entry movement of the branch (Efetivar_Estoques_Iniciais), a series or
''' batch product also getting its series or batches registered.
''' </summary>
Public Class Classe_ProdServ_Estoque_Inicial
    Inherits S9Classe_Dados(Of Classe_ProdServ_Estoque_Inicial_Tipos)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Linha_Tipo = New Classe_ProdServ_Estoque_Inicial_Tipos
    End Sub

    ''' <summary>The product whose stock is started.</summary>
    Public Property Produto As Prod_Serv

    ''' <summary>The line being typed.</summary>
    Public Property Linha_Tipo As Classe_ProdServ_Estoque_Inicial_Tipos

    ''' <summary>The lines to effect.</summary>
    Public ReadOnly Property Lista_Tipos As New ObservableCollection(Of Classe_ProdServ_Estoque_Inicial_Tipos)

    Public ReadOnly Property Lista_Tem_Registros_Tipos As Boolean
        Get
            Return Lista_Tipos.Count > 0
        End Get
    End Property

    ''' <summary>Whether the lines were read (the screen clears it to read them again).</summary>
    Public Property Buscou_Tipos As Boolean

    ''' <summary>The lines of the last spreadsheet read that were refused, with the reason.</summary>
    Public ReadOnly Property Lista_Erros_Arquivo_Serie As New List(Of String)

    Private ReadOnly Property Codigo_Tipo As String
        Get
            Return If(Produto Is Nothing, "", Produto.Tipo)
        End Get
    End Property

    Private Shared ReadOnly Tipo_Serie As String = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie))
    Private Shared ReadOnly Tipo_Lote As String = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote))

    ''' <summary>
    ''' Checks the line typed and puts it in the list, starting another: a quantity is required; a series product needs a
    ''' series not listed yet (one unit each), a batch product its batch.
    ''' </summary>
    Public Sub Colocar_Linha_Lista()
        Validar_Linha(Linha_Tipo, Codigo_Tipo, Lista_Tipos)
        Lista_Tipos.Add(Linha_Tipo)
        Linha_Tipo = New Classe_ProdServ_Estoque_Inicial_Tipos With {.Quantidade = If(Codigo_Tipo = Tipo_Serie, 1D, 0D)}
        Envia_Propriedade_Alterada("Linha_Tipo")
        Envia_Propriedade_Alterada("Lista_Tem_Registros_Tipos")
    End Sub

    Public Shared Sub Validar_Linha(Item As Classe_ProdServ_Estoque_Inicial_Tipos, Tipo As String, Lista As IEnumerable(Of Classe_ProdServ_Estoque_Inicial_Tipos))
        If Tipo = Tipo_Serie Then
            Dim Serie = If(Item.Serie, "").Trim()
            If Serie = "" Then Throw New Campo_Obrigatorio_Branco("Série")
            If Lista.Any(Function(L) String.Equals(If(L.Serie, "").Trim(), Serie, StringComparison.OrdinalIgnoreCase)) Then Throw New Campo_Incorreto("Série", "A série " & Serie & " já está na lista.")
            Item.Serie = Serie
            Item.Quantidade = 1
        ElseIf Tipo = Tipo_Lote AndAlso If(Item.Lote, "").Trim() = "" Then
            Throw New Campo_Obrigatorio_Branco("Lote")
        End If
        If Item.Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Estoque")
    End Sub

    ''' <summary>Takes the lines given out of the list.</summary>
    Public Sub Remover_Item_Lista(Itens As IEnumerable(Of Classe_ProdServ_Estoque_Inicial_Tipos))
        For Each Item In Itens.ToList()
            Lista_Tipos.Remove(Item)
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros_Tipos")
    End Sub

    ''' <summary>Drops the lines not effected and the line being typed.</summary>
    Public Sub Desfaz_Alteracoes()
        Lista_Tipos.Clear()
        Lista_Erros_Arquivo_Serie.Clear()
        Linha_Tipo = New Classe_ProdServ_Estoque_Inicial_Tipos With {.Quantidade = If(Codigo_Tipo = Tipo_Serie, 1D, 0D)}
        Envia_Propriedade_Alterada("Linha_Tipo")
        Envia_Propriedade_Alterada("Lista_Tem_Registros_Tipos")
    End Sub

    ''' <summary>Before another spreadsheet is read: the lines not effected are dropped; True, the reading may go on.</summary>
    Public Function Fechar() As Task(Of Boolean)
        Desfaz_Alteracoes()
        Return Task.FromResult(True)
    End Function

    ''' <summary>
    ''' Reads the series of the first column of the spreadsheet's first sheet (a header "Série" is skipped) into the list,
    ''' through the list's Dispatcher; a blank or repeated series goes to Lista_Erros_Arquivo_Serie.
    ''' </summary>
    Public Sub Importar_Series_Arquivo(Caminho As String, Despachante As Dispatcher)
        Lista_Erros_Arquivo_Serie.Clear()
        Dim Series As List(Of String)
        Using Planilha = SpreadsheetDocument.Open(Caminho, False)
            Series = Primeira_Coluna(Planilha)
        End Using
        Dim Novas As New List(Of Classe_ProdServ_Estoque_Inicial_Tipos)
        Dim Numero = 0
        For Each Serie In Series
            Numero += 1
            If Numero = 1 AndAlso Serie.Trim().ToUpperInvariant().StartsWith("S") AndAlso Serie.Trim().Length <= 6 AndAlso Not Serie.Any(AddressOf Char.IsDigit) Then Continue For
            Dim Lida As New Classe_ProdServ_Estoque_Inicial_Tipos With {.Serie = Serie, .Quantidade = 1}
            Try
                Validar_Linha(Lida, Tipo_Serie, Lista_Tipos.Concat(Novas))
                Novas.Add(Lida)
            Catch ex As Exception
                Lista_Erros_Arquivo_Serie.Add("Linha " & Numero & ": " & ex.Message)
            End Try
        Next
        Dim Colocar = Sub()
                          For Each Nova In Novas
                              Lista_Tipos.Add(Nova)
                          Next
                          Envia_Propriedade_Alterada("Lista_Tem_Registros_Tipos")
                      End Sub
        If Despachante Is Nothing Then Colocar() Else Despachante.Invoke(Colocar)
    End Sub

    Private Shared Function Primeira_Coluna(Planilha As SpreadsheetDocument) As List(Of String)
        Dim Livro = Planilha.WorkbookPart
        Dim Folha = Livro.Workbook.Descendants(Of Sheet)().FirstOrDefault()
        Dim Valores As New List(Of String)
        If Folha Is Nothing Then Return Valores
        Dim Parte = DirectCast(Livro.GetPartById(Folha.Id), WorksheetPart)
        Dim Textos = If(Livro.SharedStringTablePart Is Nothing, Nothing, Livro.SharedStringTablePart.SharedStringTable)
        For Each Fila In Parte.Worksheet.Descendants(Of Row)()
            Dim Celula = Fila.Elements(Of Cell)().FirstOrDefault(Function(C) C.CellReference Is Nothing OrElse C.CellReference.Value.StartsWith("A"))
            If Celula Is Nothing OrElse Celula.CellValue Is Nothing Then Continue For
            Dim Valor = Celula.CellValue.Text
            If Celula.DataType IsNot Nothing AndAlso Celula.DataType.Value = CellValues.SharedString AndAlso Textos IsNot Nothing Then
                Valor = Textos.ElementAt(CInt(Valor)).InnerText
            End If
            Valores.Add(If(Valor, "").Trim())
        Next
        Return Valores
    End Function

    ''' <summary>
    ''' Effects the lines as an entry movement of the current branch dated today (its items' stock effected), registers
    ''' the series or batches of the product, and empties the list.
    ''' </summary>
    Public Async Function Efetivar_Estoques_Iniciais() As Task
        Dim Linhas = Lista_Tipos.ToList()
        Dim Item_Produto = Produto
        Dim Tipo = Codigo_Tipo
        Dim Filial = Ambiente.Filial_Atual.Instancia.Ordem
        Await Task.Run(Sub()
                           Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                               Dim Movimento As New Movimento With {.Ordem_Filial = Filial, .Data = Date.Today, .Efetivado_Estoque = True,
                                                                    .Entrada_Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada)),
                                                                    .Observacao = "Estoque inicial"}
                               Contexto.Set(Of Movimento)().Add(Movimento)
                               Salvar(Contexto, False)
                               Contexto.Set(Of View_Movimento_Pesquisa)().Add(View_Movimento_Pesquisa.Do_Movimento(Movimento))
                               For Each Item In Linhas
                                   Dim Linha_Item = Contexto.Set(Of View_Movimento_Prod_Serv)().Add(New View_Movimento_Prod_Serv With {
                                       .Ordem_Movimento = Movimento.Ordem, .Ordem_Prod_Serv = Item_Produto.Ordem, .Codigo = Item_Produto.Codigo, .Nome = Item_Produto.Nome,
                                       .Tipo = Tipo, .Quantidade = Item.Quantidade, .Estoque_Efetivado = Item.Quantidade})
                                   ' The item names its serial number or lot (registered first, for its key), as an entry's items do.
                                   If Tipo = Tipo_Serie Then
                                       Dim Serie = Contexto.Set(Of Prod_Serv_Serie)().Add(New Prod_Serv_Serie With {.Ordem_Prod_Serv = Item_Produto.Ordem, .Serie = Item.Serie, .Disponivel = True})
                                       Salvar(Contexto, False)
                                       Linha_Item.NView_Movimento_Prod_Serv_Serie.Add(New View_Movimento_Prod_Serv_Serie With {
                                           .Ordem_Movimento = Movimento.Ordem, .Ordem_Prod_Serv = Item_Produto.Ordem, .Ordem_Prod_Serv_Serie = Serie.Ordem, .Serie = Serie.Serie,
                                           .Quantidade_Itens = 1D, .Estoque_Efetivado = 1D})
                                   ElseIf Tipo = Tipo_Lote Then
                                       Dim Lote = Contexto.Set(Of Prod_Serv_Lote)().Add(New Prod_Serv_Lote With {.Ordem_Prod_Serv = Item_Produto.Ordem, .Lote = Item.Lote.Trim(), .Quantidade = Item.Quantidade,
                                                                                                             .Data_Fabricacao = Item.Fabricacao, .Data_Validade = Item.Validade})
                                       Salvar(Contexto, False)
                                       Linha_Item.NView_Movimento_Prod_Serv_Lote.Add(New View_Movimento_Prod_Serv_Lote With {
                                           .Ordem_Movimento = Movimento.Ordem, .Ordem_Prod_Serv = Item_Produto.Ordem, .Ordem_Prod_Serv_Lote = Lote.Ordem, .Lote = Lote.Lote,
                                           .Quantidade_Itens = Item.Quantidade, .Estoque_Efetivado = Item.Quantidade, .Data_Fabricacao = Lote.Data_Fabricacao, .Data_Validade = Lote.Data_Validade})
                                   End If
                               Next
                               Salvar(Contexto, False)
                           End Using
                       End Sub)
        Lista_Tipos.Clear()
        Envia_Propriedade_Alterada("Lista_Tem_Registros_Tipos")
    End Function

End Class
