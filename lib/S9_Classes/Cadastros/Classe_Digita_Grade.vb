Imports System.Collections.ObjectModel
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The grid entry (Tela_Digita_Grade): for a grid product (Produto) and a colour (Detalhes_Cor) it lists the product's
''' sizes (Lista_Combinacao, Valida_Combinacao), the quantities typed become movement items of the grid items of that
''' colour and size (Carrega_Produtos_Grade, added to Lista_Produtos_Grade at the unit price and tax rates given).
''' </summary>
Public Class Classe_Digita_Grade
    Inherits BindableBase

    ''' <summary>Raised when a colour is chosen: the screen then lists its sizes (Valida_Combinacao).</summary>
    Public Event Validar_Cor_Tamanho_Produto()

    Public Sub New()
        AddHandler Detalhes_Cor.Valor_SalvarChanged, Sub()
                                                         If Ordem_Cor <> 0 Then RaiseEvent Validar_Cor_Tamanho_Produto()
                                                     End Sub
    End Sub

    Private _Produto As New View_Movimento_Prod_Serv

    ''' <summary>The grid product chosen (a new empty row when none); choosing another clears the colour and its sizes.</summary>
    Public Property Produto As View_Movimento_Prod_Serv
        Get
            Return _Produto
        End Get
        Set(value As View_Movimento_Prod_Serv)
            _Produto = If(value, New View_Movimento_Prod_Serv)
            Detalhes_Cor.Inicializar()
            Lista_Combinacao = New ObservableCollection(Of Tamanho_Qtde)
            Envia_Propriedade_Alterada("Produto")
            If _Produto.Ordem_Prod_Serv.HasValue Then Carrega_Foto(_Produto.Ordem_Prod_Serv)
        End Set
    End Property

    ''' <summary>The colour of the sizes typed.</summary>
    Public ReadOnly Property Detalhes_Cor As New Detalhes_Sub_Tabela(Of Cores)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private ReadOnly Property Ordem_Cor As Integer
        Get
            Return If(IsNumeric(Detalhes_Cor.Valor_Salvar), CInt(Detalhes_Cor.Valor_Salvar), 0)
        End Get
    End Property

    Private _Foto_Produto_Atual As String

    ''' <summary>The picture shown of the product or row selected.</summary>
    Public Property Foto_Produto_Atual As String
        Get
            Return _Foto_Produto_Atual
        End Get
        Set(value As String)
            SetProperty(_Foto_Produto_Atual, value)
        End Set
    End Property

    Private _Preco_Unitario As Decimal
    Public Property Preco_Unitario As Decimal
        Get
            Return _Preco_Unitario
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Unitario, value)
        End Set
    End Property

    Private _Percentual_ICMS As Decimal
    Public Property Percentual_ICMS As Decimal
        Get
            Return _Percentual_ICMS
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_ICMS, value)
        End Set
    End Property

    Private _Percentual_IPI As Decimal
    Public Property Percentual_IPI As Decimal
        Get
            Return _Percentual_IPI
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_IPI, value)
        End Set
    End Property

    ''' <summary>After the quantities are loaded the product stays (only the colour is cleared) when set; else both clear.</summary>
    Public Property Nao_Limpar_Produtos As Boolean

    Private _Lista_Combinacao As New ObservableCollection(Of Tamanho_Qtde)

    ''' <summary>The sizes of the product in the colour chosen (empty when the product has no grid item of that colour).</summary>
    Public Property Lista_Combinacao As ObservableCollection(Of Tamanho_Qtde)
        Get
            Return _Lista_Combinacao
        End Get
        Set(value As ObservableCollection(Of Tamanho_Qtde))
            _Lista_Combinacao = value
            Envia_Propriedade_Alterada("Lista_Combinacao")
        End Set
    End Property

    ''' <summary>Why the sizes could not be listed ("" when they were).</summary>
    Public Property Mensagem_Erro_Validar_Lista As String = ""

    ''' <summary>The movement items made of the quantities typed, returned to the movement.</summary>
    Public ReadOnly Property Lista_Produtos_Grade As New ObservableCollection(Of View_Movimento_Prod_Serv)

    ''' <summary>The quantity and the value of the items listed.</summary>
    Public ReadOnly Property Quantidade_Total As Decimal
        Get
            Return Lista_Produtos_Grade.Sum(Function(I) I.Quantidade)
        End Get
    End Property

    Public ReadOnly Property Valor_Total As Decimal
        Get
            Return Lista_Produtos_Grade.Sum(Function(I) I.Preco_Total)
        End Get
    End Property

    ''' <summary>Lists the sizes of the product's grid items, each marked whether the colour chosen has it.</summary>
    Public Sub Valida_Combinacao()
        Mensagem_Erro_Validar_Lista = ""
        Dim Ordem_Produto = Produto.Ordem_Prod_Serv.GetValueOrDefault()
        Dim Cor = Ordem_Cor
        If Ordem_Produto = 0 Then
            Mensagem_Erro_Validar_Lista = "Informe o produto grade."
        ElseIf Cor = 0 Then
            Mensagem_Erro_Validar_Lista = "Informe a cor."
        Else
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Grades = Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking().Where(Function(G) G.Ordem_Prod_Serv = Ordem_Produto).ToList()
                Lista_Combinacao = New ObservableCollection(Of Tamanho_Qtde)(Montar_Combinacao(Grades, Cor))
            End Using
        End If
        Envia_Propriedade_Alterada("Mensagem_Erro_Validar_Lista")
    End Sub

    ''' <summary>
    ''' The sizes of the grid items (in size code order), each existing when an item of the colour has it; none when the
    ''' colour has no item.
    ''' </summary>
    Public Shared Function Montar_Combinacao(Grades As IEnumerable(Of View_Prod_Serv_Grade), Ordem_Cor As Integer) As List(Of Tamanho_Qtde)
        If Not Grades.Any(Function(G) G.Ordem_Cor = Ordem_Cor) Then Return New List(Of Tamanho_Qtde)
        Return (From G In Grades
                Group By G.Ordem_Tamanho Into Itens = Group
                Let Da_Cor = Itens.FirstOrDefault(Function(I) I.Ordem_Cor = Ordem_Cor)
                Order By Itens.First().Codigo_Tamanho
                Select New Tamanho_Qtde With {.Ordem_Tamanho = Ordem_Tamanho, .Codigo_Tamanho = Itens.First().Codigo_Tamanho,
                                              .Nome_Tamanho = Itens.First().Nome_Tamanho, .Existe = Da_Cor IsNot Nothing,
                                              .Codigo = If(Da_Cor Is Nothing, "", Da_Cor.Codigo)}).ToList()
    End Function

    ''' <summary>
    ''' Makes the quantities typed into items of the list (a size already listed in the colour gets the quantity added),
    ''' then clears the quantities, the colour and, unless Nao_Limpar_Produtos, the product.
    ''' </summary>
    Public Sub Carrega_Produtos_Grade()
        Dim Digitados = Lista_Combinacao.Where(Function(T) T.Existe AndAlso T.Quantidade > 0).ToList()
        If Digitados.Count = 0 Then Throw New Exception("Informe a quantidade de ao menos um tamanho.")
        Dim Cor = Ordem_Cor
        Dim Codigo_Cor = Convert.ToString(Detalhes_Cor.Valor_Chave), Nome_Cor = Convert.ToString(Detalhes_Cor.Valor_Detalhe)
        Na_Tela(Sub()
                    For Each Tamanho In Digitados
                        Adicionar_Item(Lista_Produtos_Grade, Produto, Cor, Codigo_Cor, Nome_Cor, Tamanho, Preco_Unitario, Percentual_ICMS)
                    Next
                    Atualiza_Valor_Lista()
                End Sub)
        Dim Manter_Produto = Nao_Limpar_Produtos
        Na_Tela(Sub()
                    If Manter_Produto Then
                        Detalhes_Cor.Inicializar()
                        Lista_Combinacao = New ObservableCollection(Of Tamanho_Qtde)
                    Else
                        Produto = New View_Movimento_Prod_Serv
                    End If
                End Sub)
    End Sub

    ''' <summary>Adds the quantity of the size (of the product and colour) to Lista: to its row when listed, else as a new row.</summary>
    Public Shared Sub Adicionar_Item(Lista As IList(Of View_Movimento_Prod_Serv), Produto As View_Movimento_Prod_Serv, Ordem_Cor As Integer, Codigo_Cor As String, Nome_Cor As String,
                                     Tamanho As Tamanho_Qtde, Preco_Unitario As Decimal, Percentual_ICMS As Decimal)
        Dim Item = Lista.FirstOrDefault(Function(I) I.Ordem_Prod_Serv = Produto.Ordem_Prod_Serv AndAlso I.Ordem_Cor = Ordem_Cor AndAlso I.Ordem_Tamanho = Tamanho.Ordem_Tamanho)
        If Item Is Nothing Then
            Item = New View_Movimento_Prod_Serv With {.Ordem_Prod_Serv = Produto.Ordem_Prod_Serv, .Codigo = Produto.Codigo, .Nome = Produto.Nome,
                                                      .Codigo_Completo = Tamanho.Codigo, .Foto_Produto = Produto.Foto_Produto,
                                                      .Ordem_Cor = Ordem_Cor, .Codigo_Cor = Codigo_Cor, .Nome_Cor = Nome_Cor,
                                                      .Ordem_Tamanho = Tamanho.Ordem_Tamanho, .Codigo_Tamanho = Tamanho.Codigo_Tamanho, .Nome_Tamanho = Tamanho.Nome_Tamanho,
                                                      .Preco_Unitario = Preco_Unitario, .ICMS_Normal_Percentual = Percentual_ICMS}
            Lista.Add(Item)
        End If
        Item.Quantidade += Tamanho.Quantidade
        Item.Preco_Total = Math.Round(Item.Quantidade * Item.Preco_Unitario, 2)
        Item.Preco_Total_Com_Desconto = Item.Preco_Total
    End Sub

    ''' <summary>Recalculates the value of each item listed (after a quantity is changed) and the totals.</summary>
    Public Sub Atualiza_Valor_Lista()
        For Each Item In Lista_Produtos_Grade
            Item.Preco_Total = Math.Round(Item.Quantidade * Item.Preco_Unitario, 2)
            Item.Preco_Total_Com_Desconto = Item.Preco_Total
        Next
        Envia_Propriedade_Alterada("Quantidade_Total")
        Envia_Propriedade_Alterada("Valor_Total")
    End Sub

    ''' <summary>Takes the items out of the list.</summary>
    Public Sub Excluir(Itens As IEnumerable(Of View_Movimento_Prod_Serv))
        For Each Item In Itens.ToList()
            Lista_Produtos_Grade.Remove(Item)
        Next
        Atualiza_Valor_Lista()
    End Sub

    ''' <summary>Starts again: no product, colour, sizes or items.</summary>
    Public Sub Recomecar_Listar_Grade()
        Lista_Produtos_Grade.Clear()
        Produto = New View_Movimento_Prod_Serv
        Foto_Produto_Atual = Nothing
        Atualiza_Valor_Lista()
    End Sub

    ''' <summary>Shows the first picture of the product.</summary>
    Public Sub Carrega_Foto(Ordem_Prod_Serv As Integer?)
        Dim Ordem = Ordem_Prod_Serv.GetValueOrDefault()
        If Ordem = 0 Then
            Foto_Produto_Atual = Nothing
            Exit Sub
        End If
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Foto_Produto_Atual = Contexto.Set(Of Prod_Serv_Fotos)().Where(Function(F) F.Ordem_Prod_Serv = Ordem).OrderBy(Function(F) F.Posicao).Select(Function(F) F.Foto).FirstOrDefault()
        End Using
    End Sub

    ''' <summary>Runs the change of the listed collections on the screen's thread (the loading runs on another one).</summary>
    Private Shared Sub Na_Tela(Acao As Action)
        If Application.Current Is Nothing OrElse Application.Current.Dispatcher.CheckAccess() Then Acao() Else Application.Current.Dispatcher.Invoke(Acao)
    End Sub

End Class
