Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Report of the sales of up to nine branches side by side: for each product or service sold in
''' the period (exit movements not deleted), the quantity or the value (Tipo) sold in each branch
''' of Lista_Filiais and in all of them.
''' </summary>
Public Class Classe_Vendas_Varias_Filiais_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Maximo_Filiais As Integer = 9

    Public Enum Tipos
        Quantidade
        Valor
    End Enum

    Private _Data_Inicial As Date? = New Date(Date.Today.Year, Date.Today.Month, 1)
    Private _Data_Final As Date? = Date.Today
    Private _Tipo As Tipos = Tipos.Quantidade
    Private _Servicos As Boolean
    Private _Linhas As New List(Of Linha_Vendas_Varias_Filiais)

    Public Event Terminou_Busca()

    ''' <summary>The branches compared, in the order of the columns.</summary>
    Public ReadOnly Property Lista_Filiais As New ObservableCollection(Of View_Funcionarios_Filiais_Permitido)

    Public ReadOnly Property Lista_Tipos As Tipos() = {Tipos.Quantidade, Tipos.Valor}

    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    Public Property Data_Final As Date?
        Get
            Return _Data_Final
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final, value)
        End Set
    End Property

    ''' <summary>Whether the columns show quantities or values sold.</summary>
    Public Property Tipo As Tipos
        Get
            Return _Tipo
        End Get
        Set(value As Tipos)
            SetProperty(_Tipo, value)
        End Set
    End Property

    ''' <summary>Whether services are listed with the products.</summary>
    Public Property Servicos As Boolean
        Get
            Return _Servicos
        End Get
        Set(value As Boolean)
            SetProperty(_Servicos, value)
        End Set
    End Property

    ''' <summary>The rows read by Pesquisar_Vendas.</summary>
    Public ReadOnly Property Linhas As List(Of Linha_Vendas_Varias_Filiais)
        Get
            Return _Linhas
        End Get
    End Property

    ''' <summary>Adds a branch to the list; the message says why it was not added ("" when it was).</summary>
    Public Function Adiciona_Filial(Codigo As String, Nome As String, Ordem As Integer) As String
        If Lista_Filiais.Any(Function(F) F.Ordem = Ordem) Then Return "A filial " & Codigo & " - " & Nome & " já está na lista."
        If Lista_Filiais.Count >= Maximo_Filiais Then Return "É possível adicionar apenas " & Maximo_Filiais & " filiais."
        Lista_Filiais.Add(New View_Funcionarios_Filiais_Permitido With {.Ordem = Ordem, .Codigo = Codigo, .Nome = Nome})
        Return ""
    End Function

    ''' <summary>Removes the branch of the code from the list; the message says why it was not removed ("" when it was).</summary>
    Public Function Remove_Filial(Codigo As String) As String
        Dim Filial = Lista_Filiais.FirstOrDefault(Function(F) F.Codigo = Codigo)
        If Filial Is Nothing Then Return "A filial " & Codigo & " não está na lista."
        Lista_Filiais.Remove(Filial)
        Return ""
    End Function

    Private Sub Validar()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
        If Lista_Filiais.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "Adicione ao menos uma filial.")
    End Sub

    ''' <summary>
    ''' One row per item code sold, in name order, with what was sold in each branch (by position in
    ''' Filiais, the branch keys) and the total. Vendas are the sales, Itens their items; deleted
    ''' items are left out, and services unless Servicos.
    ''' </summary>
    Public Function Montar_Linhas(Vendas As IEnumerable(Of Movimento), Itens As IEnumerable(Of View_Movimento_Prod_Serv), Filiais As IList(Of Integer)) As List(Of Linha_Vendas_Varias_Filiais)
        Dim Filial_Da_Venda = Vendas.ToDictionary(Function(V) V.Ordem, Function(V) V.Ordem_Filial)
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Dim Linhas As New Dictionary(Of String, Linha_Vendas_Varias_Filiais)
        For Each Item In Itens.Where(Function(I) Not I.Linha_Excluida AndAlso (Servicos OrElse I.Tipo <> Servico) AndAlso Filial_Da_Venda.ContainsKey(I.Ordem_Movimento))
            Dim Coluna = Filiais.IndexOf(Filial_Da_Venda(Item.Ordem_Movimento))
            If Coluna < 0 Then Continue For
            Dim Linha As Linha_Vendas_Varias_Filiais = Nothing
            If Not Linhas.TryGetValue(Item.Codigo, Linha) Then
                Linha = New Linha_Vendas_Varias_Filiais With {.Codigo = Item.Codigo, .Nome = Item.Nome}
                Linhas(Item.Codigo) = Linha
            End If
            Dim Valor = If(Tipo = Tipos.Quantidade, Item.Quantidade, Item.Preco_Total_Com_Desconto)
            Dim Propriedade = GetType(Linha_Vendas_Varias_Filiais).GetProperty("Filial_" & (Coluna + 1))
            Propriedade.SetValue(Linha, CDec(Propriedade.GetValue(Linha)) + Valor)
            Linha.Total += Valor
        Next
        Return Linhas.Values.OrderBy(Function(L) L.Nome).ToList()
    End Function

    ''' <summary>Reads the sales of the period in the branches of the list (Linhas), then raises Terminou_Busca.</summary>
    Public Sub Pesquisar_Vendas()
        Validar()
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Data_Inicial.Value.Date
        Dim Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filiais = Lista_Filiais.Select(Function(F) F.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Vendas = Contexto.Set(Of Movimento)().AsNoTracking().
                Where(Function(M) M.Tipo_Operacao = Saida AndAlso (M.Apagado Is Nothing OrElse M.Apagado <> "S") AndAlso
                                  M.Data >= Inicio AndAlso M.Data < Fim AndAlso Filiais.Contains(M.Ordem_Filial)).ToList()
            Dim Ordens = Vendas.Select(Function(V) V.Ordem).ToList()
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().Where(Function(I) Ordens.Contains(I.Ordem_Movimento)).ToList()
            _Linhas = Montar_Linhas(Vendas, Itens, Filiais)
        End Using
        RaiseEvent Terminou_Busca()
    End Sub

    ''' <summary>The layout: one column per branch of the list, all summed.</summary>
    Public Function Modelo() As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("Vendas em Várias Filiais - " & If(Tipo = Tipos.Quantidade, "Quantidade", "Valor"))
        Dim Formato = If(Tipo = Tipos.Quantidade, "N3", "N2")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Nome")
        For i = 0 To Lista_Filiais.Count - 1
            Layout.Coluna("Filial_" & (i + 1), Lista_Filiais(i).Codigo, Formato, True)
        Next
        Layout.Coluna("Total", "Total", Formato, True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Cabecalho.Add(New Campo_Relatorio("Filiais") With {.Text = String.Join(", ", Lista_Filiais.Select(Function(F) F.Codigo & " - " & F.Nome))})
        Layout.Paisagem = Lista_Filiais.Count > 4
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

    ''' <summary>Opens the report of the rows read by Pesquisar_Vendas.</summary>
    Public Sub Abrir_Relatorio()
        Relatorio.Abrir(Linhas, Modelo())
    End Sub

End Class
