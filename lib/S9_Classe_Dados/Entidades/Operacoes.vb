Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Operacoes.
''' </summary>
Public Class Operacoes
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

    Private _COFINS_Percentual_Norm As Decimal
    Public Property COFINS_Percentual_Norm As Decimal
        Get
            Return _COFINS_Percentual_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_COFINS_Percentual_Norm, value)
        End Set
    End Property

    Private _COFINS_Percentual_Norm_Servico As Decimal
    Public Property COFINS_Percentual_Norm_Servico As Decimal
        Get
            Return _COFINS_Percentual_Norm_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_COFINS_Percentual_Norm_Servico, value)
        End Set
    End Property

    Private _CRT_Cli_For As String
    Public Property CRT_Cli_For As String
        Get
            Return _CRT_Cli_For
        End Get
        Set(value As String)
            SetProperty(_CRT_Cli_For, value)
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

    Private _Codigo_Operacao As String
    Public Property Codigo_Operacao As String
        Get
            Return _Codigo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Operacao, value)
        End Set
    End Property

    Private _Dados_Importacao As Boolean
    Public Property Dados_Importacao As Boolean
        Get
            Return _Dados_Importacao
        End Get
        Set(value As Boolean)
            SetProperty(_Dados_Importacao, value)
        End Set
    End Property

    Private _E_Ordem_Plano_Contas3 As String
    Public Property E_Ordem_Plano_Contas3 As String
        Get
            Return _E_Ordem_Plano_Contas3
        End Get
        Set(value As String)
            SetProperty(_E_Ordem_Plano_Contas3, value)
        End Set
    End Property

    Private _Entrada_Saida As String
    Public Property Entrada_Saida As String
        Get
            Return _Entrada_Saida
        End Get
        Set(value As String)
            SetProperty(_Entrada_Saida, value)
        End Set
    End Property

    Private _ICMS_CST_CSOSN As Decimal
    Public Property ICMS_CST_CSOSN As Decimal
        Get
            Return _ICMS_CST_CSOSN
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_CST_CSOSN, value)
        End Set
    End Property

    Private _ICMS_Norm_Omitir_Opcionais_51 As Decimal
    Public Property ICMS_Norm_Omitir_Opcionais_51 As Decimal
        Get
            Return _ICMS_Norm_Omitir_Opcionais_51
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Norm_Omitir_Opcionais_51, value)
        End Set
    End Property

    Private _ICMS_Norm_Percentual_Diferido As Decimal
    Public Property ICMS_Norm_Percentual_Diferido As Decimal
        Get
            Return _ICMS_Norm_Percentual_Diferido
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Norm_Percentual_Diferido, value)
        End Set
    End Property

    Private _ICMS_Percentual_Norm As Decimal
    Public Property ICMS_Percentual_Norm As Decimal
        Get
            Return _ICMS_Percentual_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Percentual_Norm, value)
        End Set
    End Property

    Private _IPI_CST_Servico As Decimal
    Public Property IPI_CST_Servico As Decimal
        Get
            Return _IPI_CST_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_CST_Servico, value)
        End Set
    End Property

    Private _IPI_Percentual As Decimal
    Public Property IPI_Percentual As Decimal
        Get
            Return _IPI_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_Percentual, value)
        End Set
    End Property

    Private _IPI_Percentual_Servico As Decimal
    Public Property IPI_Percentual_Servico As Decimal
        Get
            Return _IPI_Percentual_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_Percentual_Servico, value)
        End Set
    End Property

    Private _Imp_Fiscal_Percentual_Produto As Decimal
    Public Property Imp_Fiscal_Percentual_Produto As Decimal
        Get
            Return _Imp_Fiscal_Percentual_Produto
        End Get
        Set(value As Decimal)
            SetProperty(_Imp_Fiscal_Percentual_Produto, value)
        End Set
    End Property

    Private _Imp_Fiscal_Percentual_Servico As Decimal
    Public Property Imp_Fiscal_Percentual_Servico As Decimal
        Get
            Return _Imp_Fiscal_Percentual_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_Imp_Fiscal_Percentual_Servico, value)
        End Set
    End Property

    Private _Imp_Fiscal_Tipo_Produto As String
    Public Property Imp_Fiscal_Tipo_Produto As String
        Get
            Return _Imp_Fiscal_Tipo_Produto
        End Get
        Set(value As String)
            SetProperty(_Imp_Fiscal_Tipo_Produto, value)
        End Set
    End Property

    Private _Imp_Fiscal_Tipo_Servico As String
    Public Property Imp_Fiscal_Tipo_Servico As String
        Get
            Return _Imp_Fiscal_Tipo_Servico
        End Get
        Set(value As String)
            SetProperty(_Imp_Fiscal_Tipo_Servico, value)
        End Set
    End Property

    Private _Importa_XML As Boolean
    Public Property Importa_XML As Boolean
        Get
            Return _Importa_XML
        End Get
        Set(value As Boolean)
            SetProperty(_Importa_XML, value)
        End Set
    End Property

    Private _Impostos_Simples_Nacional As Boolean
    Public Property Impostos_Simples_Nacional As Boolean
        Get
            Return _Impostos_Simples_Nacional
        End Get
        Set(value As Boolean)
            SetProperty(_Impostos_Simples_Nacional, value)
        End Set
    End Property

    Private _Lotes_Tela_Expedicao As Boolean
    Public Property Lotes_Tela_Expedicao As Boolean
        Get
            Return _Lotes_Tela_Expedicao
        End Get
        Set(value As Boolean)
            SetProperty(_Lotes_Tela_Expedicao, value)
        End Set
    End Property

    Private _Momento_Efetiva_Estoque As Decimal
    Public Property Momento_Efetiva_Estoque As Decimal
        Get
            Return _Momento_Efetiva_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Momento_Efetiva_Estoque, value)
        End Set
    End Property

    Private _Momento_Efetiva_Financeiro As String
    Public Property Momento_Efetiva_Financeiro As String
        Get
            Return _Momento_Efetiva_Financeiro
        End Get
        Set(value As String)
            SetProperty(_Momento_Efetiva_Financeiro, value)
        End Set
    End Property

    Private _Mostrar_Tela_NF As Boolean
    Public Property Mostrar_Tela_NF As Boolean
        Get
            Return _Mostrar_Tela_NF
        End Get
        Set(value As Boolean)
            SetProperty(_Mostrar_Tela_NF, value)
        End Set
    End Property

    Private _Mostrar_Tela_Ticket As Boolean
    Public Property Mostrar_Tela_Ticket As Boolean
        Get
            Return _Mostrar_Tela_Ticket
        End Get
        Set(value As Boolean)
            SetProperty(_Mostrar_Tela_Ticket, value)
        End Set
    End Property

    Private _Movimenta_Comissao As Decimal
    Public Property Movimenta_Comissao As Decimal
        Get
            Return _Movimenta_Comissao
        End Get
        Set(value As Decimal)
            SetProperty(_Movimenta_Comissao, value)
        End Set
    End Property

    Private _Movimenta_Dinheiro As Boolean
    Public Property Movimenta_Dinheiro As Boolean
        Get
            Return _Movimenta_Dinheiro
        End Get
        Set(value As Boolean)
            SetProperty(_Movimenta_Dinheiro, value)
        End Set
    End Property

    Private _Movimenta_Estoque As Decimal
    Public Property Movimenta_Estoque As Decimal
        Get
            Return _Movimenta_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Movimenta_Estoque, value)
        End Set
    End Property

    Private _Movimento_Efetivado As Boolean
    Public Property Movimento_Efetivado As Boolean
        Get
            Return _Movimento_Efetivado
        End Get
        Set(value As Boolean)
            SetProperty(_Movimento_Efetivado, value)
        End Set
    End Property

    Private _NF_Manual_Fiscal As Boolean
    Public Property NF_Manual_Fiscal As Boolean
        Get
            Return _NF_Manual_Fiscal
        End Get
        Set(value As Boolean)
            SetProperty(_NF_Manual_Fiscal, value)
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

    Private _Observacoes As String
    Public Property Observacoes As String
        Get
            Return _Observacoes
        End Get
        Set(value As String)
            SetProperty(_Observacoes, value)
        End Set
    End Property

    Private _Orcamento_Muda_Saldo As Decimal
    Public Property Orcamento_Muda_Saldo As Decimal
        Get
            Return _Orcamento_Muda_Saldo
        End Get
        Set(value As Decimal)
            SetProperty(_Orcamento_Muda_Saldo, value)
        End Set
    End Property

    Private _Ordem_CFOP_Prod_CF As Integer
    Public Property Ordem_CFOP_Prod_CF As Integer
        Get
            Return _Ordem_CFOP_Prod_CF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP_Prod_CF, value)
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

    Private _Ordem_CFOP_Serv_CF As Integer
    Public Property Ordem_CFOP_Serv_CF As Integer
        Get
            Return _Ordem_CFOP_Serv_CF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP_Serv_CF, value)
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

    Private _Ordem_Layout_Impressao_Ticket As Integer
    Public Property Ordem_Layout_Impressao_Ticket As Integer
        Get
            Return _Ordem_Layout_Impressao_Ticket
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Layout_Impressao_Ticket, value)
        End Set
    End Property

    Private _Ordem_Operacao_Fiscal As Integer
    Public Property Ordem_Operacao_Fiscal As Integer
        Get
            Return _Ordem_Operacao_Fiscal
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao_Fiscal, value)
        End Set
    End Property

    Private _PIS_COFINS_CST As Decimal
    Public Property PIS_COFINS_CST As Decimal
        Get
            Return _PIS_COFINS_CST
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_COFINS_CST, value)
        End Set
    End Property

    Private _PIS_COFINS_CST_Servico As Decimal
    Public Property PIS_COFINS_CST_Servico As Decimal
        Get
            Return _PIS_COFINS_CST_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_COFINS_CST_Servico, value)
        End Set
    End Property

    Private _PIS_Percentual_Norm As Decimal
    Public Property PIS_Percentual_Norm As Decimal
        Get
            Return _PIS_Percentual_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_Percentual_Norm, value)
        End Set
    End Property

    Private _PIS_Percentual_Norm_Servico As Decimal
    Public Property PIS_Percentual_Norm_Servico As Decimal
        Get
            Return _PIS_Percentual_Norm_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_Percentual_Norm_Servico, value)
        End Set
    End Property

    Private _Padrao_Cadastro_Filiais_Ticket As Boolean
    Public Property Padrao_Cadastro_Filiais_Ticket As Boolean
        Get
            Return _Padrao_Cadastro_Filiais_Ticket
        End Get
        Set(value As Boolean)
            SetProperty(_Padrao_Cadastro_Filiais_Ticket, value)
        End Set
    End Property

    Private _Permite_Nota As Boolean
    Public Property Permite_Nota As Boolean
        Get
            Return _Permite_Nota
        End Get
        Set(value As Boolean)
            SetProperty(_Permite_Nota, value)
        End Set
    End Property

    Private _S_Processa_Servico As Boolean
    Public Property S_Processa_Servico As Boolean
        Get
            Return _S_Processa_Servico
        End Get
        Set(value As Boolean)
            SetProperty(_S_Processa_Servico, value)
        End Set
    End Property

    Private _Series_Tela_Expedicao As Boolean
    Public Property Series_Tela_Expedicao As Boolean
        Get
            Return _Series_Tela_Expedicao
        End Get
        Set(value As Boolean)
            SetProperty(_Series_Tela_Expedicao, value)
        End Set
    End Property

    Private _Serv_PIS_COFINS_CSLL_Valor_Minimo As Decimal
    Public Property Serv_PIS_COFINS_CSLL_Valor_Minimo As Decimal
        Get
            Return _Serv_PIS_COFINS_CSLL_Valor_Minimo
        End Get
        Set(value As Decimal)
            SetProperty(_Serv_PIS_COFINS_CSLL_Valor_Minimo, value)
        End Set
    End Property

    Private _Ticket_Efetivado As Boolean
    Public Property Ticket_Efetivado As Boolean
        Get
            Return _Ticket_Efetivado
        End Get
        Set(value As Boolean)
            SetProperty(_Ticket_Efetivado, value)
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

    Private _Tipo_E_Requisicao_Material As Boolean
    Public Property Tipo_E_Requisicao_Material As Boolean
        Get
            Return _Tipo_E_Requisicao_Material
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_E_Requisicao_Material, value)
        End Set
    End Property

    Private _Usar_CSOSN As Boolean
    Public Property Usar_CSOSN As Boolean
        Get
            Return _Usar_CSOSN
        End Get
        Set(value As Boolean)
            SetProperty(_Usar_CSOSN, value)
        End Set
    End Property

    Private _Usar_Seguinte_Modelo_Ticket As Boolean
    Public Property Usar_Seguinte_Modelo_Ticket As Boolean
        Get
            Return _Usar_Seguinte_Modelo_Ticket
        End Get
        Set(value As Boolean)
            SetProperty(_Usar_Seguinte_Modelo_Ticket, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
        End Set
    End Property

    Private _Nome_Nota As String
    ''' <summary>The name of the operation printed on the invoice.</summary>
    Public Property Nome_Nota As String
        Get
            Return _Nome_Nota
        End Get
        Set(value As String)
            SetProperty(_Nome_Nota, value)
        End Set
    End Property

    Private _E_Fornecedor_Prod_Serv As String
    ''' <summary>On an entry, how the supplier is written on the products (empty: overwrite the last one).</summary>
    Public Property E_Fornecedor_Prod_Serv As String
        Get
            Return _E_Fornecedor_Prod_Serv
        End Get
        Set(value As String)
            SetProperty(_E_Fornecedor_Prod_Serv, value)
        End Set
    End Property

    Private _Serie_Nota As String
    ''' <summary>The series of the notes the operation issues (the fiscal tab).</summary>
    Public Property Serie_Nota As String
        Get
            Return _Serie_Nota
        End Get
        Set(value As String)
            SetProperty(_Serie_Nota, value)
        End Set
    End Property

    Private _Subserie_Nota As String
    ''' <summary>The subseries of the notes the operation issues.</summary>
    Public Property Subserie_Nota As String
        Get
            Return _Subserie_Nota
        End Get
        Set(value As String)
            SetProperty(_Subserie_Nota, value)
        End Set
    End Property

    Private _CFPS As String
    ''' <summary>The CFPS code of the operation (whole number).</summary>
    Public Property CFPS As String
        Get
            Return _CFPS
        End Get
        Set(value As String)
            SetProperty(_CFPS, value)
        End Set
    End Property

    ''' <summary>Entrada_Saida ("E" or "S") read as the operation type.</summary>
    <NotMapped>
    Public Property Tipo_Operacao As S9_Ambiente.Enumerador.Tipos_Operacao
        Get
            Return If(Entrada_Saida = "E", S9_Ambiente.Enumerador.Tipos_Operacao.Entrada, S9_Ambiente.Enumerador.Tipos_Operacao.Saida)
        End Get
        Set(value As S9_Ambiente.Enumerador.Tipos_Operacao)
            Entrada_Saida = If(value = S9_Ambiente.Enumerador.Tipos_Operacao.Entrada, "E", "S")
        End Set
    End Property

End Class
