Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados

''' <summary>
''' The spreading of a movement's new discount or surcharge (the discount screen's
''' Classe_Novos_Descontos_Acrescimos_Movimento) over its items: the value for products falls on the
''' product items and the value for services on the services, each item taking the share of its
''' total (promotional items are left out when the screen left their total out); the general value
''' falls on the whole movement, not on the items. Lista holds the items' shares (empty when nothing
''' falls on the items). The movement's row keeps it (Movimento.Detalhe_Descontos_Sobre_Itens).
''' </summary>
Public Class Classe_Movimento_Descontos_Sobre_Itens

    ''' <summary>The share of the discount and surcharge that falls on one item.</summary>
    Public Class Parte_Item
        Public Property Item As Movimento_Item
        Public Property Desconto As Decimal
        Public Property Acrescimo As Decimal
    End Class

    Private ReadOnly _Movimento As Classe_Movimento

    Public Sub New(Movimento As Classe_Movimento)
        _Movimento = Movimento
    End Sub

    ''' <summary>The items' shares of the last spreading.</summary>
    Public ReadOnly Property Lista As New List(Of Parte_Item)

    ''' <summary>The new discount or surcharge last spread (Nothing before the first).</summary>
    Public Property Novo As Classe_Novos_Descontos_Acrescimos_Movimento

    ''' <summary>The movement's total with the discount (surcharge) it had before the last spreading.</summary>
    Public Property Total_Anterior As Decimal

    ''' <summary>The movement's total with the new discount (surcharge).</summary>
    Public Property Total_Novo As Decimal

    ''' <summary>Spreads the new discount or surcharge over the movement's items (see the class).</summary>
    Public Sub Rateia_Descontos_Acrescimos_Valor_Com_Novo_Documento(Novo_Desconto As Classe_Novos_Descontos_Acrescimos_Movimento)
        Novo = Novo_Desconto
        Lista.Clear()
        Dim Movimento = _Movimento.Linha
        Dim Itens = _Movimento.Controlador_Itens.Lista_Sem_Excluidos
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico))
        Dim Sem_Promocionais = Novo_Desconto.Preco_Total_Geral_Desconsiderado <> 0
        Dim Produtos = Itens.Where(Function(I) I.Linha_Banco_Dados.Tipo <> Servico AndAlso Not (Sem_Promocionais AndAlso I.Linha_Banco_Dados.Utilizou_Preco_Promocional)).ToList()
        Dim Servicos = Itens.Where(Function(I) I.Linha_Banco_Dados.Tipo = Servico AndAlso Not (Sem_Promocionais AndAlso I.Linha_Banco_Dados.Utilizou_Preco_Promocional)).ToList()
        Acumular(Ratear(Produtos.Select(Function(I) I.Preco_Total_Com_Desconto).ToList(), Novo_Desconto.Novo_Desc_Acr_Valor_Prod), Produtos, Novo_Desconto.Acrescimo)
        Acumular(Ratear(Servicos.Select(Function(I) I.Preco_Total_Com_Desconto).ToList(), Novo_Desconto.Novo_Desc_Acr_Valor_Serv), Servicos, Novo_Desconto.Acrescimo)

        Dim Sinal = If(Novo_Desconto.Acrescimo, 1D, -1D)
        Dim Anterior = If(Novo_Desconto.Acrescimo, Movimento.Acrescimo_Total_Prod + Movimento.Acrescimo_Total_Serv + Movimento.Acrescimo_Total_Geral,
                                                   Movimento.Desconto_Total_Prod + Movimento.Desconto_Total_Serv + Movimento.Desconto_Total_Geral)
        Dim Novo_Valor = Novo_Desconto.Novo_Desc_Acr_Valor_Prod + Novo_Desconto.Novo_Desc_Acr_Valor_Serv + Novo_Desconto.Novo_Desc_Acr_Valor_Geral
        Total_Anterior = Movimento.Preco_Total_Com_Desconto_Somado + Sinal * Anterior
        Total_Novo = Movimento.Preco_Total_Com_Desconto_Somado + Sinal * Novo_Valor
    End Sub

    Private Sub Acumular(Partes As List(Of Decimal), Itens As List(Of Movimento_Item), Acrescimo As Boolean)
        For i = 0 To Itens.Count - 1
            If Partes(i) = 0 Then Continue For
            Lista.Add(New Parte_Item With {.Item = Itens(i), .Desconto = If(Acrescimo, 0D, Partes(i)), .Acrescimo = If(Acrescimo, Partes(i), 0D)})
        Next
    End Sub

    ''' <summary>
    ''' A value spread over totals in proportion to each, in cents; the last total takes what the
    ''' rounding left, so the shares add up to the value. No totals (or all 0): no shares.
    ''' </summary>
    Public Shared Function Ratear(Totais As IList(Of Decimal), Valor As Decimal) As List(Of Decimal)
        Dim Partes As New List(Of Decimal)
        Dim Soma = Totais.Sum()
        If Totais.Count = 0 Then Return Partes
        If Soma = 0 OrElse Valor = 0 Then Return Totais.Select(Function(T) 0D).ToList()
        Dim Distribuido = 0D
        For i = 0 To Totais.Count - 1
            Dim Parte = If(i = Totais.Count - 1, Valor - Distribuido, Math.Round(Valor * Totais(i) / Soma, 2, MidpointRounding.AwayFromZero))
            Partes.Add(Parte)
            Distribuido += Parte
        Next
        Return Partes
    End Function

    ''' <summary>
    ''' Each item's discount in a fiscal document of the movement: its own (Desconto_Valor) and its share of the
    ''' movement's discount on the total, that of products over the products, of services over the services and the
    ''' general one over all the items, in proportion to their totals (Ratear). Under the movement's "Lançar desconto na
    ''' diferença" (Limite_Desconto_Preco_Promocional) the discount screen's base leaves the promotional prices out: the
    ''' shares fall on the other items (on all when every one is promotional).
    ''' </summary>
    Public Shared Function Descontos_Itens(Movimento As Movimento, Itens As IList(Of View_Movimento_Prod_Serv)) As Dictionary(Of View_Movimento_Prod_Serv, Decimal)
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico))
        Dim Descontos = Itens.ToDictionary(Function(I) I, Function(I) I.Desconto_Valor)
        Dim Detalhe = TryCast(Movimento.Detalhe_Descontos_Sobre_Itens, Classe_Movimento_Descontos_Sobre_Itens)
        Dim Na_Diferenca = Itens.Any(Function(I) I.Utilizou_Preco_Promocional) AndAlso Detalhe IsNot Nothing AndAlso
                           Detalhe._Movimento.Limite_Desconto_Preco_Promocional = S9_Ambiente.Enumerador.Movimento.Desconto_Precos_Promocionais.Lancar_Desconto_Na_Diferenca
        Dim Base = Function(Lista As IEnumerable(Of View_Movimento_Prod_Serv)) If(Na_Diferenca AndAlso Lista.Any(Function(I) Not I.Utilizou_Preco_Promocional),
                                                                                Lista.Where(Function(I) Not I.Utilizou_Preco_Promocional), Lista).ToList()
        For Each Parte In {Tuple.Create(Base(Itens.Where(Function(I) I.Tipo <> Servico)), Movimento.Desconto_Total_Prod),
                           Tuple.Create(Base(Itens.Where(Function(I) I.Tipo = Servico)), Movimento.Desconto_Total_Serv),
                           Tuple.Create(Base(Itens), Movimento.Desconto_Total_Geral)}
            Dim Partes = Ratear(Parte.Item1.Select(Function(I) I.Preco_Total_Com_Desconto).ToList(), Parte.Item2)
            For i = 0 To Partes.Count - 1
                Descontos(Parte.Item1(i)) += Partes(i)
            Next
        Next
        Return Descontos
    End Function

End Class
