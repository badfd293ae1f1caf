Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The cost and sale calculation of a purchase's items: for each product, the unit cost the purchase
''' gives (product value with discount, plus freight and accessory expenses, less the ICMS recovered when
''' the calculation credits it, over the quantity), the markup of its sale price over that cost, and how
''' the cost differs from the last cost (Ultimate) and from the average cost (Media) of the branch, with
''' the spread of the costs paid in the product's earlier purchases (Desvio_Padrao). Gravar_Dados keeps
''' the calculated costs as the products' cost in the branch.
''' </summary>
Public Class Classe_Tela_Calculo_Custo_Venda_Entrada
    Inherits BindableBase

    ''' <summary>Credits the recovered ICMS (subtracts it from the cost).</summary>
    Public Const Calculo_Com_Credito As Integer = 0
    ''' <summary>Takes the cost as paid, with no tax credit.</summary>
    Public Const Calculo_Sem_Credito As Integer = 1

    ''' <summary>One product of the calculation.</summary>
    Public Class Item_Custo_Venda
        Inherits BindableBase

        Public Property Ordem_Prod_Serv As Integer
        Public Property Codigo As String
        Public Property Nome As String
        Public Property Quantidade As Decimal
        Public Property Valor_Produtos As Decimal
        Public Property Frete As Decimal
        Public Property Despesas_Acessorias As Decimal
        Public Property ICMS_Recuperar As Decimal
        Public Property Preco_Venda As Decimal
        Public Property Ultimo_Custo As Decimal
        Public Property Custo_Medio As Decimal
        Public Property Custos_Anteriores As New List(Of Decimal)

        Private _Custo_Calculado As Decimal
        Public Property Custo_Calculado As Decimal
            Get
                Return _Custo_Calculado
            End Get
            Set(value As Decimal)
                SetProperty(_Custo_Calculado, value)
            End Set
        End Property

        Private _Markup_Calculado As Decimal
        Public Property Markup_Calculado As Decimal
            Get
                Return _Markup_Calculado
            End Get
            Set(value As Decimal)
                SetProperty(_Markup_Calculado, value)
            End Set
        End Property

        Private _Ultimate As Decimal
        Public Property Ultimate As Decimal
            Get
                Return _Ultimate
            End Get
            Set(value As Decimal)
                SetProperty(_Ultimate, value)
            End Set
        End Property

        Private _Media As Decimal
        Public Property Media As Decimal
            Get
                Return _Media
            End Get
            Set(value As Decimal)
                SetProperty(_Media, value)
            End Set
        End Property

        Private _Desvio_Padrao As Decimal
        Public Property Desvio_Padrao As Decimal
            Get
                Return _Desvio_Padrao
            End Get
            Set(value As Decimal)
                SetProperty(_Desvio_Padrao, value)
            End Set
        End Property

        ''' <summary>Works out the cost and the percentages of the item for the kind of calculation.</summary>
        Public Sub Calcular(Tipo_Calculo As Integer)
            Custo_Calculado = Custo_Unitario(Valor_Produtos, Frete, Despesas_Acessorias, If(Tipo_Calculo = Calculo_Sem_Credito, 0D, ICMS_Recuperar), Quantidade)
            Markup_Calculado = Variacao_Percentual(Preco_Venda, Custo_Calculado)
            Ultimate = Variacao_Percentual(Custo_Calculado, Ultimo_Custo)
            Media = Variacao_Percentual(Custo_Calculado, Custo_Medio)
            Desvio_Padrao = Desvio_Padrao_Percentual(Custos_Anteriores)
        End Sub
    End Class

    Private ReadOnly _Controlador_Movimento As Classe_Movimento

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    Public ReadOnly Property Lista_Custo_Venda As New ObservableCollection(Of Item_Custo_Venda)

    Private _Tipo_Calculo_Selecionado As Integer = Calculo_Com_Credito
    Public Property Tipo_Calculo_Selecionado As Integer
        Get
            Return _Tipo_Calculo_Selecionado
        End Get
        Set(value As Integer)
            SetProperty(_Tipo_Calculo_Selecionado, value)
        End Set
    End Property

    ''' <summary>Empties the calculation.</summary>
    Public Sub Limpar_Dados()
        Lista_Custo_Venda.Clear()
    End Sub

    ''' <summary>
    ''' Adds the purchase's products (items of one product are summed) with the branch's last and average
    ''' cost, the sale price and the unit costs of the product's earlier purchases, and calculates them.
    ''' </summary>
    Public Sub Adicionar_Itens(Itens As IEnumerable(Of Movimento_Item))
        Dim Ordem_Filial = Filial()
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Ordem_Movimento = If(_Controlador_Movimento.Linha Is Nothing, 0, _Controlador_Movimento.Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Grupo In Itens.Where(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault() <> 0).GroupBy(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.Value)
                Dim Ordem_Prod_Serv = Grupo.Key
                Dim Primeiro = Grupo.First().Linha_Banco_Dados
                Dim Custo = Contexto.Set(Of Prod_Serv_Filial)().AsNoTracking().FirstOrDefault(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso P.Ordem_Filial = Ordem_Filial)
                Dim Ordem_Tabela = Primeiro.Ordem_Tabela_Preco
                Dim Precos = Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking().Where(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv).ToList()
                Dim Preco = If(Precos.FirstOrDefault(Function(P) P.Ordem_Tabela_Preco = Ordem_Tabela), Precos.FirstOrDefault())
                Dim Anteriores = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)()
                                  Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                  Where I.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso Not I.Linha_Excluida AndAlso M.Entrada_Saida = Entrada AndAlso
                                        M.Ordem_Filial = Ordem_Filial AndAlso M.Ordem <> Ordem_Movimento AndAlso I.Quantidade <> 0
                                  Select I.Preco_Total_Com_Desconto / I.Quantidade).ToList()
                Dim Item As New Item_Custo_Venda With {
                    .Ordem_Prod_Serv = Ordem_Prod_Serv, .Codigo = Primeiro.Codigo, .Nome = Primeiro.Nome,
                    .Quantidade = Grupo.Sum(Function(I) I.Linha_Banco_Dados.Quantidade),
                    .Valor_Produtos = Grupo.Sum(Function(I) I.Linha_Banco_Dados.Preco_Total_Com_Desconto),
                    .Frete = Grupo.Sum(Function(I) I.Linha_Banco_Dados.Frete_Valor),
                    .Despesas_Acessorias = Grupo.Sum(Function(I) I.Linha_Banco_Dados.Despesa_Acessoria),
                    .ICMS_Recuperar = Grupo.Sum(Function(I) I.Linha_Banco_Dados.ICMS_Normal_Valor),
                    .Preco_Venda = If(Preco Is Nothing, 0D, Preco.Preco),
                    .Ultimo_Custo = If(Custo Is Nothing, 0D, Custo.Preco_Custo),
                    .Custo_Medio = If(Custo Is Nothing, 0D, Custo.Preco_Custo_Medio),
                    .Custos_Anteriores = Anteriores}
                Item.Calcular(Tipo_Calculo_Selecionado)
                Lista_Custo_Venda.Add(Item)
            Next
        End Using
    End Sub

    ''' <summary>Recalculates the list for the selected kind of calculation; returns why it cannot (empty when done).</summary>
    Public Function Calcular_Lista() As String
        If Lista_Custo_Venda.Count = 0 Then Return "Não há produtos para calcular o custo."
        For Each Item In Lista_Custo_Venda
            Item.Calcular(Tipo_Calculo_Selecionado)
        Next
        Return ""
    End Function

    ''' <summary>Keeps each calculated cost as the product's cost in the movement's branch.</summary>
    Public Sub Gravar_Dados()
        If Lista_Custo_Venda.Count = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Produto", "Não há produtos para gravar o custo.")
        Dim Ordem_Filial = Filial()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Item In Lista_Custo_Venda
                Dim Ordem_Prod_Serv = Item.Ordem_Prod_Serv
                Dim Custo = Contexto.Set(Of Prod_Serv_Filial)().FirstOrDefault(Function(P) P.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso P.Ordem_Filial = Ordem_Filial)
                If Custo Is Nothing Then
                    Custo = New Prod_Serv_Filial With {.Ordem_Prod_Serv = Ordem_Prod_Serv, .Ordem_Filial = Ordem_Filial}
                    Contexto.Set(Of Prod_Serv_Filial)().Add(Custo)
                End If
                Custo.Preco_Custo = Item.Custo_Calculado
                Item.Ultimo_Custo = Item.Custo_Calculado
            Next
            Contexto.SaveChanges()
        End Using
        Calcular_Lista()
    End Sub

    Private Function Filial() As Integer
        If _Controlador_Movimento.Linha IsNot Nothing AndAlso _Controlador_Movimento.Linha.Ordem_Filial <> 0 Then Return _Controlador_Movimento.Linha.Ordem_Filial
        Return Ambiente.Filial_Atual.Instancia.Ordem
    End Function

    ''' <summary>The unit cost: product value plus freight and accessory expenses, less the ICMS credited, over the quantity (0 with no quantity).</summary>
    Public Shared Function Custo_Unitario(Valor_Produtos As Decimal, Frete As Decimal, Despesas As Decimal, ICMS_Recuperar As Decimal, Quantidade As Decimal) As Decimal
        If Quantidade = 0 Then Return 0D
        Return Math.Round((Valor_Produtos + Frete + Despesas - ICMS_Recuperar) / Quantidade, 4)
    End Function

    ''' <summary>How much Valor is above (or below) Base, in percent of Base (0 with no base).</summary>
    Public Shared Function Variacao_Percentual(Valor As Decimal, Base As Decimal) As Decimal
        If Base = 0 Then Return 0D
        Return Math.Round((Valor - Base) / Base * 100, 2)
    End Function

    ''' <summary>The standard deviation of the values in percent of their mean (0 with fewer than two values).</summary>
    Public Shared Function Desvio_Padrao_Percentual(Valores As IList(Of Decimal)) As Decimal
        If Valores Is Nothing OrElse Valores.Count < 2 Then Return 0D
        Dim Media = Valores.Average()
        If Media = 0 Then Return 0D
        Dim Variancia = Valores.Sum(Function(V) CDbl((V - Media) * (V - Media))) / Valores.Count
        Return Math.Round(CDec(Math.Sqrt(Variancia)) / Media * 100, 2)
    End Function

End Class
