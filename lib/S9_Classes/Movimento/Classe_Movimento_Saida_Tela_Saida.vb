Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The movement of the sale screens (exit movements). Somente_Busca makes a controller used only
''' to search and read movements (to copy or import their items), not to enter one.
''' </summary>
Public Class Classe_Movimento_Saida_Tela_Saida
    Inherits Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Saida)

    Private ReadOnly _Somente_Busca As Boolean

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(Somente_Busca As Boolean, Optional Tipo_Tela As Telas_Movimento = Telas_Movimento.Saida)
        MyBase.New(Tipo_Tela, New Classe_Movimento_Item_Saida_Tela_Saida)
        _Somente_Busca = Somente_Busca
    End Sub

    ''' <summary>True for a controller used only to search movements.</summary>
    Public ReadOnly Property Somente_Busca As Boolean
        Get
            Return _Somente_Busca
        End Get
    End Property

#Region "Troca simplificada"

    Private ReadOnly _Controladores_Entrada As New List(Of Classe_Entrada_Tela_Troca_Simplificada)
    Private _Valor_Total_Produtos_Trocados As Decimal
    Private _Quantidade_Total_Produtos_Trocados As Decimal

    ''' <summary>The returns of the simple exchange, one entry movement per referenced document.</summary>
    Public ReadOnly Property Controladores_Entrada As List(Of Classe_Entrada_Tela_Troca_Simplificada)
        Get
            Return _Controladores_Entrada
        End Get
    End Property

    ''' <summary>The items the customer gives back (of every return, deleted ones left out).</summary>
    Public ReadOnly Property Lista_Prod_Serv_Devolvidos As List(Of Movimento_Item)
        Get
            Return _Controladores_Entrada.SelectMany(Function(C) C.Controlador_Itens.Lista_Sem_Excluidos).ToList
        End Get
    End Property

    ''' <summary>The value of the items given back (worked out by Calcular_Valor_Produtos_Trocados).</summary>
    Public ReadOnly Property Valor_Total_Produtos_Trocados As Decimal
        Get
            Return _Valor_Total_Produtos_Trocados
        End Get
    End Property

    ''' <summary>The quantity of the items given back (worked out by Calcular_Valor_Produtos_Trocados).</summary>
    Public ReadOnly Property Quantidade_Total_Produtos_Trocados As Decimal
        Get
            Return _Quantidade_Total_Produtos_Trocados
        End Get
    End Property

    ''' <summary>The most decimals a quantity of the items given back may have.</summary>
    Public ReadOnly Property Maximo_Casas_Decimais_Produtos_Trocados As Integer
        Get
            Dim Itens = Lista_Prod_Serv_Devolvidos
            If Itens.Count = 0 Then Return 0
            Return Itens.Max(Function(I) I.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais)
        End Get
    End Property

    ''' <summary>Totals each return and the items given back (their value with discount, and quantity).</summary>
    Public Sub Calcular_Valor_Produtos_Trocados()
        For Each Controlador In _Controladores_Entrada
            Controlador.Calcula_Campos_Totalizadores(Nothing)
        Next
        Dim Totais = Totalizar_Trocados(Lista_Prod_Serv_Devolvidos)
        _Valor_Total_Produtos_Trocados = Totais.Valor
        _Quantidade_Total_Produtos_Trocados = Totais.Quantidade
        Envia_Propriedade_Alterada("Valor_Total_Produtos_Trocados")
        Envia_Propriedade_Alterada("Quantidade_Total_Produtos_Trocados")
    End Sub

    ''' <summary>The value (with discount) and the quantity of items given back.</summary>
    Public Shared Function Totalizar_Trocados(Itens As IEnumerable(Of Movimento_Item)) As (Valor As Decimal, Quantidade As Decimal)
        Return (Itens.Sum(Function(I) I.Preco_Total_Com_Desconto), Itens.Sum(Function(I) I.Quantidade))
    End Function

#End Region

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Saida
        End Get
    End Property

End Class
