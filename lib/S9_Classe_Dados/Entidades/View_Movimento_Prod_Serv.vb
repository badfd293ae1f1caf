Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Movimento_Prod_Serv.
''' </summary>
Public Class View_Movimento_Prod_Serv
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Desconto_Percentual As Decimal
    Public Property Desconto_Percentual As Decimal
        Get
            Return _Desconto_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Percentual, value)
        End Set
    End Property

    Private _Efetivado_Financeiro As Boolean
    Public Property Efetivado_Financeiro As Boolean
        Get
            Return _Efetivado_Financeiro
        End Get
        Set(value As Boolean)
            SetProperty(_Efetivado_Financeiro, value)
        End Set
    End Property

    Private _Estoque_Efetivado As Decimal
    Public Property Estoque_Efetivado As Decimal
        Get
            Return _Estoque_Efetivado
        End Get
        Set(value As Decimal)
            SetProperty(_Estoque_Efetivado, value)
        End Set
    End Property

    Private _Foto_Produto As String
    Public Property Foto_Produto As String
        Get
            Return _Foto_Produto
        End Get
        Set(value As String)
            SetProperty(_Foto_Produto, value)
        End Set
    End Property

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer?
    Public Property Ordem_Prod_Serv As Integer?
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer?)
            SetProperty(_Ordem_Prod_Serv, value)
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

    Private _Quantidade As Decimal
    Public Property Quantidade As Decimal
        Get
            Return _Quantidade
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade, value)
        End Set
    End Property

    Private _Quantidade_Itens As Decimal
    Public Property Quantidade_Itens As Decimal
        Get
            Return _Quantidade_Itens
        End Get
        Set(value As Decimal)
            SetProperty(_Quantidade_Itens, value)
        End Set
    End Property

    Private _Retornar_View As String
    Public Property Retornar_View As String
        Get
            Return _Retornar_View
        End Get
        Set(value As String)
            SetProperty(_Retornar_View, value)
        End Set
    End Property

    Private _Sequencia_Referenciada As Integer
    Public Property Sequencia_Referenciada As Integer
        Get
            Return _Sequencia_Referenciada
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia_Referenciada, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Ordem_Tabela_Preco As Integer
    Public Property Ordem_Tabela_Preco As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Preco, value)
        End Set
    End Property

    Private _Ordem_Vendedor As Integer
    Public Property Ordem_Vendedor As Integer
        Get
            Return _Ordem_Vendedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Vendedor, value)
        End Set
    End Property

    Private _Ordem_Vendedor2 As Integer
    Public Property Ordem_Vendedor2 As Integer
        Get
            Return _Ordem_Vendedor2
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Vendedor2, value)
        End Set
    End Property

    Private _Ordem_Comissionado As Integer
    Public Property Ordem_Comissionado As Integer
        Get
            Return _Ordem_Comissionado
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Comissionado, value)
        End Set
    End Property

    Private _Codigo_Vendedor As String
    Public Property Codigo_Vendedor As String
        Get
            Return _Codigo_Vendedor
        End Get
        Set(value As String)
            SetProperty(_Codigo_Vendedor, value)
        End Set
    End Property

    Private _Nome_Vendedor As String
    Public Property Nome_Vendedor As String
        Get
            Return _Nome_Vendedor
        End Get
        Set(value As String)
            SetProperty(_Nome_Vendedor, value)
        End Set
    End Property

    Private _Codigo_Vendedor2 As String
    Public Property Codigo_Vendedor2 As String
        Get
            Return _Codigo_Vendedor2
        End Get
        Set(value As String)
            SetProperty(_Codigo_Vendedor2, value)
        End Set
    End Property

    Private _Nome_Vendedor2 As String
    Public Property Nome_Vendedor2 As String
        Get
            Return _Nome_Vendedor2
        End Get
        Set(value As String)
            SetProperty(_Nome_Vendedor2, value)
        End Set
    End Property

    Private _Codigo_Comissionado As String
    Public Property Codigo_Comissionado As String
        Get
            Return _Codigo_Comissionado
        End Get
        Set(value As String)
            SetProperty(_Codigo_Comissionado, value)
        End Set
    End Property

    Private _Codigo_Completo As String
    Public Property Codigo_Completo As String
        Get
            Return _Codigo_Completo
        End Get
        Set(value As String)
            SetProperty(_Codigo_Completo, value)
        End Set
    End Property

    Private _Numero_Linha As Integer
    Public Property Numero_Linha As Integer
        Get
            Return _Numero_Linha
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Linha, value)
        End Set
    End Property

    Private _Qtde_Fracionada_Casas_Decimais As Integer
    Public Property Qtde_Fracionada_Casas_Decimais As Integer
        Get
            Return _Qtde_Fracionada_Casas_Decimais
        End Get
        Set(value As Integer)
            SetProperty(_Qtde_Fracionada_Casas_Decimais, value)
        End Set
    End Property

    Private _Preco_Fracionado_Casas_Decimais As Integer
    Public Property Preco_Fracionado_Casas_Decimais As Integer
        Get
            Return _Preco_Fracionado_Casas_Decimais
        End Get
        Set(value As Integer)
            SetProperty(_Preco_Fracionado_Casas_Decimais, value)
        End Set
    End Property

    Private _Qtde_Conferir As Decimal
    Public Property Qtde_Conferir As Decimal
        Get
            Return _Qtde_Conferir
        End Get
        Set(value As Decimal)
            SetProperty(_Qtde_Conferir, value)
        End Set
    End Property

    ''' <summary>The item was checked out in the expedition (its whole quantity).</summary>
    Private _Conferido_Expedicao As Boolean
    Public Property Conferido_Expedicao As Boolean
        Get
            Return _Conferido_Expedicao
        End Get
        Set(value As Boolean)
            SetProperty(_Conferido_Expedicao, value)
        End Set
    End Property

    Private _Desconto_Maximo As Decimal
    Public Property Desconto_Maximo As Decimal
        Get
            Return _Desconto_Maximo
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Maximo, value)
        End Set
    End Property

    Private _Limita_Desconto As Boolean
    Public Property Limita_Desconto As Boolean
        Get
            Return _Limita_Desconto
        End Get
        Set(value As Boolean)
            SetProperty(_Limita_Desconto, value)
        End Set
    End Property

    Private _Utilizou_Preco_Promocional As Boolean
    Public Property Utilizou_Preco_Promocional As Boolean
        Get
            Return _Utilizou_Preco_Promocional
        End Get
        Set(value As Boolean)
            SetProperty(_Utilizou_Preco_Promocional, value)
        End Set
    End Property

    Private _Linha_Excluida As Boolean
    Public Property Linha_Excluida As Boolean
        Get
            Return _Linha_Excluida
        End Get
        Set(value As Boolean)
            SetProperty(_Linha_Excluida, value)
        End Set
    End Property

    Private _Desconto_Valor As Decimal
    Public Property Desconto_Valor As Decimal
        Get
            Return _Desconto_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Valor, value)
        End Set
    End Property

    Private _Preco_Total As Decimal
    Public Property Preco_Total As Decimal
        Get
            Return _Preco_Total
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total, value)
        End Set
    End Property

    Private _Preco_Total_Com_Desconto As Decimal
    Public Property Preco_Total_Com_Desconto As Decimal
        Get
            Return _Preco_Total_Com_Desconto
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Com_Desconto, value)
        End Set
    End Property

    Private _Observacao As String
    Public Property Observacao As String
        Get
            Return _Observacao
        End Get
        Set(value As String)
            SetProperty(_Observacao, value)
        End Set
    End Property

    Private _Ordem_CFOP_Prod_NF As Integer
    Public Property Ordem_CFOP_Prod_NF As Integer
        Get
            Return _Ordem_CFOP_Prod_NF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP_Prod_NF, value)
        End Set
    End Property

    Private _Ordem_CFOP_Serv_NF As Integer
    Public Property Ordem_CFOP_Serv_NF As Integer
        Get
            Return _Ordem_CFOP_Serv_NF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP_Serv_NF, value)
        End Set
    End Property

    Private _Codigo_CFOP_Prod_NF As String
    Public Property Codigo_CFOP_Prod_NF As String
        Get
            Return _Codigo_CFOP_Prod_NF
        End Get
        Set(value As String)
            SetProperty(_Codigo_CFOP_Prod_NF, value)
        End Set
    End Property

    Private _Codigo_CFOP_Serv_NF As String
    Public Property Codigo_CFOP_Serv_NF As String
        Get
            Return _Codigo_CFOP_Serv_NF
        End Get
        Set(value As String)
            SetProperty(_Codigo_CFOP_Serv_NF, value)
        End Set
    End Property

    Private _Nome_CFOP_Prod_NF As String
    Public Property Nome_CFOP_Prod_NF As String
        Get
            Return _Nome_CFOP_Prod_NF
        End Get
        Set(value As String)
            SetProperty(_Nome_CFOP_Prod_NF, value)
        End Set
    End Property

    Private _Nome_CFOP_Serv_NF As String
    Public Property Nome_CFOP_Serv_NF As String
        Get
            Return _Nome_CFOP_Serv_NF
        End Get
        Set(value As String)
            SetProperty(_Nome_CFOP_Serv_NF, value)
        End Set
    End Property

    ''' <summary>The serial numbers the item moves.</summary>
    Private _NView_Movimento_Prod_Serv_Serie As ICollection(Of View_Movimento_Prod_Serv_Serie) = New ObservableCollection(Of View_Movimento_Prod_Serv_Serie)
    Public Property NView_Movimento_Prod_Serv_Serie As ICollection(Of View_Movimento_Prod_Serv_Serie)
        Get
            Return _NView_Movimento_Prod_Serv_Serie
        End Get
        Set(value As ICollection(Of View_Movimento_Prod_Serv_Serie))
            SetProperty(_NView_Movimento_Prod_Serv_Serie, value)
        End Set
    End Property

    ''' <summary>The lots the item moves.</summary>
    Private _NView_Movimento_Prod_Serv_Lote As ICollection(Of View_Movimento_Prod_Serv_Lote) = New ObservableCollection(Of View_Movimento_Prod_Serv_Lote)
    Public Property NView_Movimento_Prod_Serv_Lote As ICollection(Of View_Movimento_Prod_Serv_Lote)
        Get
            Return _NView_Movimento_Prod_Serv_Lote
        End Get
        Set(value As ICollection(Of View_Movimento_Prod_Serv_Lote))
            SetProperty(_NView_Movimento_Prod_Serv_Lote, value)
        End Set
    End Property

    ''' <summary>The item's serial numbers (the same list as NView_Movimento_Prod_Serv_Serie).</summary>
    <NotMapped>
    Public ReadOnly Property Lista_Serie As ICollection(Of View_Movimento_Prod_Serv_Serie)
        Get
            Return NView_Movimento_Prod_Serv_Serie
        End Get
    End Property

    ''' <summary>The item's lots (the same list as NView_Movimento_Prod_Serv_Lote).</summary>
    <NotMapped>
    Public ReadOnly Property Lista_Lote As ICollection(Of View_Movimento_Prod_Serv_Lote)
        Get
            Return NView_Movimento_Prod_Serv_Lote
        End Get
    End Property

    Private _ICMS_Normal_Valor As Decimal
    Public Property ICMS_Normal_Valor As Decimal
        Get
            Return _ICMS_Normal_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Normal_Valor, value)
        End Set
    End Property

    Private _ICMS_Diferido_Valor_Operacao As Decimal
    Public Property ICMS_Diferido_Valor_Operacao As Decimal
        Get
            Return _ICMS_Diferido_Valor_Operacao
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Diferido_Valor_Operacao, value)
        End Set
    End Property

    ''' <summary>The item's quantity its lots do not hold yet (below zero when they hold more).</summary>
    <NotMapped>
    Public ReadOnly Property Quantidade_Falta_Lote As Decimal
        Get
            Return Quantidade - If(NView_Movimento_Prod_Serv_Lote, New List(Of View_Movimento_Prod_Serv_Lote)).Sum(Function(L) L.Quantidade_Itens)
        End Get
    End Property

    Private _ICMS_CST_CSOSN As String
    Public Property ICMS_CST_CSOSN As String
        Get
            Return _ICMS_CST_CSOSN
        End Get
        Set(value As String)
            SetProperty(_ICMS_CST_CSOSN, value)
        End Set
    End Property

    Private _CFOP_NF As String
    Public Property CFOP_NF As String
        Get
            Return _CFOP_NF
        End Get
        Set(value As String)
            SetProperty(_CFOP_NF, value)
        End Set
    End Property

    Private _Servico_Concluido As Boolean
    Public Property Servico_Concluido As Boolean
        Get
            Return _Servico_Concluido
        End Get
        Set(value As Boolean)
            SetProperty(_Servico_Concluido, value)
        End Set
    End Property

    Private _Saldo As Decimal
    Public Property Saldo As Decimal
        Get
            Return _Saldo
        End Get
        Set(value As Decimal)
            SetProperty(_Saldo, value)
        End Set
    End Property

    Private _Preco_Final_Sem_Frete As Decimal
    Public Property Preco_Final_Sem_Frete As Decimal
        Get
            Return _Preco_Final_Sem_Frete
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Final_Sem_Frete, value)
        End Set
    End Property

    Private _Percentual_Devolvido As Decimal
    Public Property Percentual_Devolvido As Decimal
        Get
            Return _Percentual_Devolvido
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_Devolvido, value)
        End Set
    End Property

    Private _PIS_COFINS_CST As String
    Public Property PIS_COFINS_CST As String
        Get
            Return _PIS_COFINS_CST
        End Get
        Set(value As String)
            SetProperty(_PIS_COFINS_CST, value)
        End Set
    End Property

    Private _Origem_Mercadoria As Integer
    Public Property Origem_Mercadoria As Integer
        Get
            Return _Origem_Mercadoria
        End Get
        Set(value As Integer)
            SetProperty(_Origem_Mercadoria, value)
        End Set
    End Property

    Private _Ordem_Tamanho As Integer
    Public Property Ordem_Tamanho As Integer
        Get
            Return _Ordem_Tamanho
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tamanho, value)
        End Set
    End Property

    Private _Ordem_Edicao As Integer
    Public Property Ordem_Edicao As Integer
        Get
            Return _Ordem_Edicao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Edicao, value)
        End Set
    End Property

    Private _Ordem_Cor As Integer
    Public Property Ordem_Cor As Integer
        Get
            Return _Ordem_Cor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cor, value)
        End Set
    End Property

    Private _Ordem_Detalhe_Vendedor1 As Integer
    Public Property Ordem_Detalhe_Vendedor1 As Integer
        Get
            Return _Ordem_Detalhe_Vendedor1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Detalhe_Vendedor1, value)
        End Set
    End Property

    Private _Ordem_Detalhe_Vendedor2 As Integer
    Public Property Ordem_Detalhe_Vendedor2 As Integer
        Get
            Return _Ordem_Detalhe_Vendedor2
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Detalhe_Vendedor2, value)
        End Set
    End Property

    Private _Numero_RECOPI As String
    Public Property Numero_RECOPI As String
        Get
            Return _Numero_RECOPI
        End Get
        Set(value As String)
            SetProperty(_Numero_RECOPI, value)
        End Set
    End Property

    Private _Nome_Tabela_Preco As String
    Public Property Nome_Tabela_Preco As String
        Get
            Return _Nome_Tabela_Preco
        End Get
        Set(value As String)
            SetProperty(_Nome_Tabela_Preco, value)
        End Set
    End Property

    Private _IPI_Valor_Devolvido As Decimal
    Public Property IPI_Valor_Devolvido As Decimal
        Get
            Return _IPI_Valor_Devolvido
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_Valor_Devolvido, value)
        End Set
    End Property

    Private _IPI_CST As String
    Public Property IPI_CST As String
        Get
            Return _IPI_CST
        End Get
        Set(value As String)
            SetProperty(_IPI_CST, value)
        End Set
    End Property

    Private _ICMS_Normal_Percentual As Decimal
    Public Property ICMS_Normal_Percentual As Decimal
        Get
            Return _ICMS_Normal_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Normal_Percentual, value)
        End Set
    End Property

    Private _ICMS_Normal_Base As Decimal
    Public Property ICMS_Normal_Base As Decimal
        Get
            Return _ICMS_Normal_Base
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Normal_Base, value)
        End Set
    End Property

    Private _ICMS_Diferido_Valor_Diferimento As Decimal
    Public Property ICMS_Diferido_Valor_Diferimento As Decimal
        Get
            Return _ICMS_Diferido_Valor_Diferimento
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Diferido_Valor_Diferimento, value)
        End Set
    End Property

    Private _ICMS_Diferido_Percentual As Decimal
    Public Property ICMS_Diferido_Percentual As Decimal
        Get
            Return _ICMS_Diferido_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Diferido_Percentual, value)
        End Set
    End Property

    Private _ICMS_Diferido_Normal_Valor As Decimal
    Public Property ICMS_Diferido_Normal_Valor As Decimal
        Get
            Return _ICMS_Diferido_Normal_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Diferido_Normal_Valor, value)
        End Set
    End Property

    Private _ICMS_Diferido_Normal_Percentual As Decimal
    Public Property ICMS_Diferido_Normal_Percentual As Decimal
        Get
            Return _ICMS_Diferido_Normal_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Diferido_Normal_Percentual, value)
        End Set
    End Property

    Private _ICMS_Diferido_Base As Decimal
    Public Property ICMS_Diferido_Base As Decimal
        Get
            Return _ICMS_Diferido_Base
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Diferido_Base, value)
        End Set
    End Property

    Private _FCI_Gerar_Calcular As Boolean
    Public Property FCI_Gerar_Calcular As Boolean
        Get
            Return _FCI_Gerar_Calcular
        End Get
        Set(value As Boolean)
            SetProperty(_FCI_Gerar_Calcular, value)
        End Set
    End Property

    Private _FCI As String
    Public Property FCI As String
        Get
            Return _FCI
        End Get
        Set(value As String)
            SetProperty(_FCI, value)
        End Set
    End Property

    Private _Excluido_Pelo_Shop As Boolean
    Public Property Excluido_Pelo_Shop As Boolean
        Get
            Return _Excluido_Pelo_Shop
        End Get
        Set(value As Boolean)
            SetProperty(_Excluido_Pelo_Shop, value)
        End Set
    End Property

    Private _Estoque_Efetivado_OS As Boolean
    Public Property Estoque_Efetivado_OS As Boolean
        Get
            Return _Estoque_Efetivado_OS
        End Get
        Set(value As Boolean)
            SetProperty(_Estoque_Efetivado_OS, value)
        End Set
    End Property

    Private _Frete_Valor As Decimal
    ''' <summary>The item's share of the note's freight (vFrete of an imported note).</summary>
    Public Property Frete_Valor As Decimal
        Get
            Return _Frete_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Frete_Valor, value)
        End Set
    End Property

    Private _Despesa_Acessoria As Decimal
    ''' <summary>The item's accessory expenses (vOutro of an imported note).</summary>
    Public Property Despesa_Acessoria As Decimal
        Get
            Return _Despesa_Acessoria
        End Get
        Set(value As Decimal)
            SetProperty(_Despesa_Acessoria, value)
        End Set
    End Property

    Private _ICMS_Simples_Base As Decimal
    ''' <summary>Base of the ICMS credit of a Simples Nacional supplier.</summary>
    Public Property ICMS_Simples_Base As Decimal
        Get
            Return _ICMS_Simples_Base
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Simples_Base, value)
        End Set
    End Property

    Private _ICMS_Simples_Valor As Decimal
    ''' <summary>ICMS credit of a Simples Nacional supplier (pCredSN).</summary>
    Public Property ICMS_Simples_Valor As Decimal
        Get
            Return _ICMS_Simples_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Simples_Valor, value)
        End Set
    End Property

    ''' <summary>The codes and names of the item's colour, size and edition.</summary>
    Private _Codigo_Cor As String
    Public Property Codigo_Cor As String
        Get
            Return _Codigo_Cor
        End Get
        Set(value As String)
            SetProperty(_Codigo_Cor, value)
        End Set
    End Property

    Private _Nome_Cor As String
    Public Property Nome_Cor As String
        Get
            Return _Nome_Cor
        End Get
        Set(value As String)
            SetProperty(_Nome_Cor, value)
        End Set
    End Property

    Private _Codigo_Tamanho As String
    Public Property Codigo_Tamanho As String
        Get
            Return _Codigo_Tamanho
        End Get
        Set(value As String)
            SetProperty(_Codigo_Tamanho, value)
        End Set
    End Property

    Private _Nome_Tamanho As String
    Public Property Nome_Tamanho As String
        Get
            Return _Nome_Tamanho
        End Get
        Set(value As String)
            SetProperty(_Nome_Tamanho, value)
        End Set
    End Property

    Private _Codigo_Edicao As String
    Public Property Codigo_Edicao As String
        Get
            Return _Codigo_Edicao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Edicao, value)
        End Set
    End Property

    Private _Nome_Edicao As String
    Public Property Nome_Edicao As String
        Get
            Return _Nome_Edicao
        End Get
        Set(value As String)
            SetProperty(_Nome_Edicao, value)
        End Set
    End Property

    ''' <summary>Whether the item's product has a CFOP of its own (it cannot go into a movement whose customer is unknown).</summary>
    Private _Prod_Serv_Possui_CFOP_Controlado As Boolean
    Public Property Prod_Serv_Possui_CFOP_Controlado As Boolean
        Get
            Return _Prod_Serv_Possui_CFOP_Controlado
        End Get
        Set(value As Boolean)
            SetProperty(_Prod_Serv_Possui_CFOP_Controlado, value)
        End Set
    End Property

    Private _Ordem_Classe_Imposto_Entrada As Integer
    ''' <summary>The product's tax class of entries the item takes (a transfer's entry keeps the one of its exit).</summary>
    Public Property Ordem_Classe_Imposto_Entrada As Integer
        Get
            Return _Ordem_Classe_Imposto_Entrada
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe_Imposto_Entrada, value)
        End Set
    End Property

    Private _FCI_Perc_Importado As Decimal
    ''' <summary>The imported share (percentage) of the item's FCI.</summary>
    Public Property FCI_Perc_Importado As Decimal
        Get
            Return _FCI_Perc_Importado
        End Get
        Set(value As Decimal)
            SetProperty(_FCI_Perc_Importado, value)
        End Set
    End Property

End Class
