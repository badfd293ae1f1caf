Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Movimento.
''' </summary>
Public Class Movimento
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

    Private _Acrescimo_Total_Geral As Decimal
    Public Property Acrescimo_Total_Geral As Decimal
        Get
            Return _Acrescimo_Total_Geral
        End Get
        Set(value As Decimal)
            SetProperty(_Acrescimo_Total_Geral, value)
        End Set
    End Property

    Private _Acrescimo_Total_Geral_Percentual As Decimal
    Public Property Acrescimo_Total_Geral_Percentual As Decimal
        Get
            Return _Acrescimo_Total_Geral_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Acrescimo_Total_Geral_Percentual, value)
        End Set
    End Property

    Private _Acrescimo_Total_Prod As Decimal
    Public Property Acrescimo_Total_Prod As Decimal
        Get
            Return _Acrescimo_Total_Prod
        End Get
        Set(value As Decimal)
            SetProperty(_Acrescimo_Total_Prod, value)
        End Set
    End Property

    Private _Acrescimo_Total_Prod_Percentual As Decimal
    Public Property Acrescimo_Total_Prod_Percentual As Decimal
        Get
            Return _Acrescimo_Total_Prod_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Acrescimo_Total_Prod_Percentual, value)
        End Set
    End Property

    Private _Acrescimo_Total_Serv As Decimal
    Public Property Acrescimo_Total_Serv As Decimal
        Get
            Return _Acrescimo_Total_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Acrescimo_Total_Serv, value)
        End Set
    End Property

    Private _Acrescimo_Total_Serv_Percentual As Decimal
    Public Property Acrescimo_Total_Serv_Percentual As Decimal
        Get
            Return _Acrescimo_Total_Serv_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Acrescimo_Total_Serv_Percentual, value)
        End Set
    End Property

    Private _Acrescimo_Valor_Somado As Decimal
    Public Property Acrescimo_Valor_Somado As Decimal
        Get
            Return _Acrescimo_Valor_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Acrescimo_Valor_Somado, value)
        End Set
    End Property

    Private _Aguardando_Cliente_Final As Boolean
    Public Property Aguardando_Cliente_Final As Boolean
        Get
            Return _Aguardando_Cliente_Final
        End Get
        Set(value As Boolean)
            SetProperty(_Aguardando_Cliente_Final, value)
        End Set
    End Property

    Private _Alteracoes_Offline As Boolean
    Public Property Alteracoes_Offline As Boolean
        Get
            Return _Alteracoes_Offline
        End Get
        Set(value As Boolean)
            SetProperty(_Alteracoes_Offline, value)
        End Set
    End Property

    Private _Apagado As Boolean
    Public Property Apagado As Boolean
        Get
            Return _Apagado
        End Get
        Set(value As Boolean)
            SetProperty(_Apagado, value)
        End Set
    End Property

    Private _CRT As String
    Public Property CRT As String
        Get
            Return _CRT
        End Get
        Set(value As String)
            SetProperty(_CRT, value)
        End Set
    End Property

    Private _Companhia_Seguradora As String
    Public Property Companhia_Seguradora As String
        Get
            Return _Companhia_Seguradora
        End Get
        Set(value As String)
            SetProperty(_Companhia_Seguradora, value)
        End Set
    End Property

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Data_Acerto_Emprestimo As Date?
    Public Property Data_Acerto_Emprestimo As Date?
        Get
            Return _Data_Acerto_Emprestimo
        End Get
        Set(value As Date?)
            SetProperty(_Data_Acerto_Emprestimo, value)
        End Set
    End Property

    Private _Data_Passou_Efetivacao_Estoque As Date?
    Public Property Data_Passou_Efetivacao_Estoque As Date?
        Get
            Return _Data_Passou_Efetivacao_Estoque
        End Get
        Set(value As Date?)
            SetProperty(_Data_Passou_Efetivacao_Estoque, value)
        End Set
    End Property

    Private _Desconto_Total_Geral As Decimal
    Public Property Desconto_Total_Geral As Decimal
        Get
            Return _Desconto_Total_Geral
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Total_Geral, value)
        End Set
    End Property

    Private _Desconto_Total_Geral_Percentual As Decimal
    Public Property Desconto_Total_Geral_Percentual As Decimal
        Get
            Return _Desconto_Total_Geral_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Total_Geral_Percentual, value)
        End Set
    End Property

    Private _Desconto_Total_Prod As Decimal
    Public Property Desconto_Total_Prod As Decimal
        Get
            Return _Desconto_Total_Prod
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Total_Prod, value)
        End Set
    End Property

    Private _Desconto_Total_Prod_Percentual As Decimal
    Public Property Desconto_Total_Prod_Percentual As Decimal
        Get
            Return _Desconto_Total_Prod_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Total_Prod_Percentual, value)
        End Set
    End Property

    Private _Desconto_Total_Serv As Decimal
    Public Property Desconto_Total_Serv As Decimal
        Get
            Return _Desconto_Total_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Total_Serv, value)
        End Set
    End Property

    Private _Desconto_Total_Serv_Percentual As Decimal
    Public Property Desconto_Total_Serv_Percentual As Decimal
        Get
            Return _Desconto_Total_Serv_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Total_Serv_Percentual, value)
        End Set
    End Property

    Private _Desconto_Valor_Somado As Decimal
    Public Property Desconto_Valor_Somado As Decimal
        Get
            Return _Desconto_Valor_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Valor_Somado, value)
        End Set
    End Property

    Private _Desefetivado_Estoque As Boolean
    Public Property Desefetivado_Estoque As Boolean
        Get
            Return _Desefetivado_Estoque
        End Get
        Set(value As Boolean)
            SetProperty(_Desefetivado_Estoque, value)
        End Set
    End Property

    Private _Desefetivado_Financeiro As Boolean
    Public Property Desefetivado_Financeiro As Boolean
        Get
            Return _Desefetivado_Financeiro
        End Get
        Set(value As Boolean)
            SetProperty(_Desefetivado_Financeiro, value)
        End Set
    End Property

    Private _Despesa_Acessoria As Decimal
    Public Property Despesa_Acessoria As Decimal
        Get
            Return _Despesa_Acessoria
        End Get
        Set(value As Decimal)
            SetProperty(_Despesa_Acessoria, value)
        End Set
    End Property

    Private _Documento As String
    Public Property Documento As String
        Get
            Return _Documento
        End Get
        Set(value As String)
            SetProperty(_Documento, value)
        End Set
    End Property

    Private _Documento_Lancar_Nota As String
    Public Property Documento_Lancar_Nota As String
        Get
            Return _Documento_Lancar_Nota
        End Get
        Set(value As String)
            SetProperty(_Documento_Lancar_Nota, value)
        End Set
    End Property

    Private _Efetivado_Estoque As Boolean? = False
    Public Property Efetivado_Estoque As Boolean?
        Get
            Return _Efetivado_Estoque
        End Get
        Set(value As Boolean?)
            SetProperty(_Efetivado_Estoque, value)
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

    Private _Efetivando_Estoque As Decimal
    Public Property Efetivando_Estoque As Decimal
        Get
            Return _Efetivando_Estoque
        End Get
        Set(value As Decimal)
            SetProperty(_Efetivando_Estoque, value)
        End Set
    End Property

    Private _Efetivando_Financeiro As Boolean
    Public Property Efetivando_Financeiro As Boolean
        Get
            Return _Efetivando_Financeiro
        End Get
        Set(value As Boolean)
            SetProperty(_Efetivando_Financeiro, value)
        End Set
    End Property

    Private _Especie_ID As Guid? = Guid.Empty
    ''' <summary>
    ''' The movement's payment species. No register of species exists, so a movement is of the empty one: the screens read it
    ''' for the installment limits (Retorna_Limite_Parcelas), which the sale screen's settings give whatever the species.
    ''' </summary>
    Public Property Especie_ID As Guid?
        Get
            Return _Especie_ID
        End Get
        Set(value As Guid?)
            SetProperty(_Especie_ID, value)
        End Set
    End Property

    Private _Finalidade As String
    Public Property Finalidade As String
        Get
            Return _Finalidade
        End Get
        Set(value As String)
            SetProperty(_Finalidade, value)
        End Set
    End Property

    Private _Frete_Descricao_Conta As String
    Public Property Frete_Descricao_Conta As String
        Get
            Return _Frete_Descricao_Conta
        End Get
        Set(value As String)
            SetProperty(_Frete_Descricao_Conta, value)
        End Set
    End Property

    Private _Frete_Valor_Separado_Somado As Decimal
    Public Property Frete_Valor_Separado_Somado As Decimal
        Get
            Return _Frete_Valor_Separado_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Frete_Valor_Separado_Somado, value)
        End Set
    End Property

    Private _Frete_Valor_Somado As Decimal
    Public Property Frete_Valor_Somado As Decimal
        Get
            Return _Frete_Valor_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Frete_Valor_Somado, value)
        End Set
    End Property

    Private _Gravando_Ticket As Boolean
    Public Property Gravando_Ticket As Boolean
        Get
            Return _Gravando_Ticket
        End Get
        Set(value As Boolean)
            SetProperty(_Gravando_Ticket, value)
        End Set
    End Property

    Private _HTML_Footer_Externo As String
    Public Property HTML_Footer_Externo As String
        Get
            Return _HTML_Footer_Externo
        End Get
        Set(value As String)
            SetProperty(_HTML_Footer_Externo, value)
        End Set
    End Property

    Private _ICMS_Subst_Valor_Somado As Decimal
    Public Property ICMS_Subst_Valor_Somado As Decimal
        Get
            Return _ICMS_Subst_Valor_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Subst_Valor_Somado, value)
        End Set
    End Property

    Private _IR_Valor As Decimal
    Public Property IR_Valor As Decimal
        Get
            Return _IR_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_IR_Valor, value)
        End Set
    End Property

    Private _Indicador_Presencial As String
    Public Property Indicador_Presencial As String
        Get
            Return _Indicador_Presencial
        End Get
        Set(value As String)
            SetProperty(_Indicador_Presencial, value)
        End Set
    End Property

    Private _Informacoes_Fisco As String
    Public Property Informacoes_Fisco As String
        Get
            Return _Informacoes_Fisco
        End Get
        Set(value As String)
            SetProperty(_Informacoes_Fisco, value)
        End Set
    End Property

    Private _Invalido As Boolean
    Public Property Invalido As Boolean
        Get
            Return _Invalido
        End Get
        Set(value As Boolean)
            SetProperty(_Invalido, value)
        End Set
    End Property

    Private _Itens As String
    Public Property Itens As String
        Get
            Return _Itens
        End Get
        Set(value As String)
            SetProperty(_Itens, value)
        End Set
    End Property

    Private _Local_Despacho As String
    Public Property Local_Despacho As String
        Get
            Return _Local_Despacho
        End Get
        Set(value As String)
            SetProperty(_Local_Despacho, value)
        End Set
    End Property

    Private _Local_Exportacao As String
    Public Property Local_Exportacao As String
        Get
            Return _Local_Exportacao
        End Get
        Set(value As String)
            SetProperty(_Local_Exportacao, value)
        End Set
    End Property

    Private _Modelo_Nota As String
    Public Property Modelo_Nota As String
        Get
            Return _Modelo_Nota
        End Get
        Set(value As String)
            SetProperty(_Modelo_Nota, value)
        End Set
    End Property

    Private _NFCE_Cupom_Bairro_Cliente As String
    Public Property NFCE_Cupom_Bairro_Cliente As String
        Get
            Return _NFCE_Cupom_Bairro_Cliente
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_Bairro_Cliente, value)
        End Set
    End Property

    Private _NFCE_Cupom_CEP_Cliente As String
    Public Property NFCE_Cupom_CEP_Cliente As String
        Get
            Return _NFCE_Cupom_CEP_Cliente
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_CEP_Cliente, value)
        End Set
    End Property

    Private _NFCE_Cupom_Cidade_Cliente As String
    Public Property NFCE_Cupom_Cidade_Cliente As String
        Get
            Return _NFCE_Cupom_Cidade_Cliente
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_Cidade_Cliente, value)
        End Set
    End Property

    Private _NFCE_Cupom_Documento_Cliente As String
    Public Property NFCE_Cupom_Documento_Cliente As String
        Get
            Return _NFCE_Cupom_Documento_Cliente
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_Documento_Cliente, value)
        End Set
    End Property

    Private _NFCE_Cupom_Endereco_Cliente As String
    Public Property NFCE_Cupom_Endereco_Cliente As String
        Get
            Return _NFCE_Cupom_Endereco_Cliente
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_Endereco_Cliente, value)
        End Set
    End Property

    Private _NFCE_Cupom_Nome_Cliente As String
    Public Property NFCE_Cupom_Nome_Cliente As String
        Get
            Return _NFCE_Cupom_Nome_Cliente
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_Nome_Cliente, value)
        End Set
    End Property

    Private _NFCE_Cupom_Numero_Cliente As String
    Public Property NFCE_Cupom_Numero_Cliente As String
        Get
            Return _NFCE_Cupom_Numero_Cliente
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_Numero_Cliente, value)
        End Set
    End Property

    Private _NFCE_Cupom_Tipo_Documento As String
    Public Property NFCE_Cupom_Tipo_Documento As String
        Get
            Return _NFCE_Cupom_Tipo_Documento
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_Tipo_Documento, value)
        End Set
    End Property

    Private _NFCE_Cupom_UF_Cliente As String
    Public Property NFCE_Cupom_UF_Cliente As String
        Get
            Return _NFCE_Cupom_UF_Cliente
        End Get
        Set(value As String)
            SetProperty(_NFCE_Cupom_UF_Cliente, value)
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

    Private _NMovimento_Transferencias As ICollection(Of Movimento_Transferencias) = New ObservableCollection(Of Movimento_Transferencias)
    Public Property NMovimento_Transferencias As ICollection(Of Movimento_Transferencias)
        Get
            Return _NMovimento_Transferencias
        End Get
        Set(value As ICollection(Of Movimento_Transferencias))
            SetProperty(_NMovimento_Transferencias, value)
        End Set
    End Property

    Private _Natureza_Movimento As String
    Public Property Natureza_Movimento As String
        Get
            Return _Natureza_Movimento
        End Get
        Set(value As String)
            SetProperty(_Natureza_Movimento, value)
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

    Private _Observacao_Fiscal As String
    Public Property Observacao_Fiscal As String
        Get
            Return _Observacao_Fiscal
        End Get
        Set(value As String)
            SetProperty(_Observacao_Fiscal, value)
        End Set
    End Property

    Private _Observacao_Fiscal_Alterado As Boolean
    Public Property Observacao_Fiscal_Alterado As Boolean
        Get
            Return _Observacao_Fiscal_Alterado
        End Get
        Set(value As Boolean)
            SetProperty(_Observacao_Fiscal_Alterado, value)
        End Set
    End Property

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Credito_Cli_For As Integer
    Public Property Ordem_Credito_Cli_For As Integer
        Get
            Return _Ordem_Credito_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Credito_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Ordem_Financeiro As Integer
    Public Property Ordem_Financeiro As Integer
        Get
            Return _Ordem_Financeiro
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Financeiro, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Checkout As Integer
    Public Property Ordem_Funcionario_Checkout As Integer
        Get
            Return _Ordem_Funcionario_Checkout
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Checkout, value)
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

    Private _Ordem_Vendedor1 As Integer
    Public Property Ordem_Vendedor1 As Integer
        Get
            Return _Ordem_Vendedor1
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Vendedor1, value)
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

    Private _Peso_Final As Decimal
    Public Property Peso_Final As Decimal
        Get
            Return _Peso_Final
        End Get
        Set(value As Decimal)
            SetProperty(_Peso_Final, value)
        End Set
    End Property

    Private _Peso_Liquido_Final As Decimal
    Public Property Peso_Liquido_Final As Decimal
        Get
            Return _Peso_Liquido_Final
        End Get
        Set(value As Decimal)
            SetProperty(_Peso_Liquido_Final, value)
        End Set
    End Property

    Private _Preco_Final_Somado As Decimal
    Public Property Preco_Final_Somado As Decimal
        Get
            Return _Preco_Final_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Final_Somado, value)
        End Set
    End Property

    Private _Preco_Total_Com_Desconto_Somado As Decimal
    Public Property Preco_Total_Com_Desconto_Somado As Decimal
        Get
            Return _Preco_Total_Com_Desconto_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Com_Desconto_Somado, value)
        End Set
    End Property

    Private _Preco_Total_Prod As Decimal
    Public Property Preco_Total_Prod As Decimal
        Get
            Return _Preco_Total_Prod
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Prod, value)
        End Set
    End Property

    Private _Preco_Total_Prod_Sem_Desconto_Somado As Decimal
    Public Property Preco_Total_Prod_Sem_Desconto_Somado As Decimal
        Get
            Return _Preco_Total_Prod_Sem_Desconto_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Prod_Sem_Desconto_Somado, value)
        End Set
    End Property

    Private _Preco_Total_Sem_Desconto_Somado As Decimal
    Public Property Preco_Total_Sem_Desconto_Somado As Decimal
        Get
            Return _Preco_Total_Sem_Desconto_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Sem_Desconto_Somado, value)
        End Set
    End Property

    Private _Preco_Total_Serv As Decimal
    Public Property Preco_Total_Serv As Decimal
        Get
            Return _Preco_Total_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Serv, value)
        End Set
    End Property

    Private _Preco_Total_Serv_Sem_Desconto_Somado As Decimal
    Public Property Preco_Total_Serv_Sem_Desconto_Somado As Decimal
        Get
            Return _Preco_Total_Serv_Sem_Desconto_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Total_Serv_Sem_Desconto_Somado, value)
        End Set
    End Property

    Private _Retencao_COFINS As Decimal
    Public Property Retencao_COFINS As Decimal
        Get
            Return _Retencao_COFINS
        End Get
        Set(value As Decimal)
            SetProperty(_Retencao_COFINS, value)
        End Set
    End Property

    Private _Retencao_CSLL As Decimal
    Public Property Retencao_CSLL As Decimal
        Get
            Return _Retencao_CSLL
        End Get
        Set(value As Decimal)
            SetProperty(_Retencao_CSLL, value)
        End Set
    End Property

    Private _Retencao_PIS As Decimal
    Public Property Retencao_PIS As Decimal
        Get
            Return _Retencao_PIS
        End Get
        Set(value As Decimal)
            SetProperty(_Retencao_PIS, value)
        End Set
    End Property

    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
        End Set
    End Property

    Private _Status_Nota As String
    Public Property Status_Nota As String
        Get
            Return _Status_Nota
        End Get
        Set(value As String)
            SetProperty(_Status_Nota, value)
        End Set
    End Property

    Private _Tem_Erro As Boolean
    Public Property Tem_Erro As Boolean
        Get
            Return _Tem_Erro
        End Get
        Set(value As Boolean)
            SetProperty(_Tem_Erro, value)
        End Set
    End Property

    Private _Ordem_Movimento_Referenciado As Integer?
    ''' <summary>The movement this one refers to (the sale a simple exchange's return gives items back from).</summary>
    Public Property Ordem_Movimento_Referenciado As Integer?
        Get
            Return _Ordem_Movimento_Referenciado
        End Get
        Set(value As Integer?)
            SetProperty(_Ordem_Movimento_Referenciado, value)
        End Set
    End Property

    Private _Ordem_Movimento_Troca As Integer
    ''' <summary>The sale a simple exchange's return was written with (its goods pay for it); undoing the sale undoes it.</summary>
    Public Property Ordem_Movimento_Troca As Integer
        Get
            Return _Ordem_Movimento_Troca
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento_Troca, value)
        End Set
    End Property

    Private _Tipo_Operacao As String
    ''' <summary>The kind of the movement's operation (its Operacoes.Tipo).</summary>
    Public Property Tipo_Operacao As String
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Operacao, value)
        End Set
    End Property

    Private _Entrada_Saida As String
    ''' <summary>Whether the movement is an entry ("E") or an exit ("S"), as its operation's Entrada_Saida.</summary>
    Public Property Entrada_Saida As String
        Get
            Return _Entrada_Saida
        End Get
        Set(value As String)
            SetProperty(_Entrada_Saida, value)
        End Set
    End Property

    Private _Tipo_Recebimento_Frete_Enum As String
    Public Property Tipo_Recebimento_Frete_Enum As String
        Get
            Return _Tipo_Recebimento_Frete_Enum
        End Get
        Set(value As String)
            SetProperty(_Tipo_Recebimento_Frete_Enum, value)
        End Set
    End Property

    Private _Total_Recebido As Decimal
    Public Property Total_Recebido As Decimal
        Get
            Return _Total_Recebido
        End Get
        Set(value As Decimal)
            SetProperty(_Total_Recebido, value)
        End Set
    End Property

    Private _UF_Exportacao As String
    Public Property UF_Exportacao As String
        Get
            Return _UF_Exportacao
        End Get
        Set(value As String)
            SetProperty(_UF_Exportacao, value)
        End Set
    End Property

    ' A movement is written from its first version on (Classe_Movimento_Log numbers the next ones).
    Private _Versao_Gravacao As String = "1"
    Public Property Versao_Gravacao As String
        Get
            Return _Versao_Gravacao
        End Get
        Set(value As String)
            SetProperty(_Versao_Gravacao, value)
        End Set
    End Property

    Private _Situacao_Expedicao As String
    Public Property Situacao_Expedicao As String
        Get
            Return _Situacao_Expedicao
        End Get
        Set(value As String)
            SetProperty(_Situacao_Expedicao, value)
        End Set
    End Property

    Private _Status_Boleto As Boolean
    Public Property Status_Boleto As Boolean
        Get
            Return _Status_Boleto
        End Get
        Set(value As Boolean)
            SetProperty(_Status_Boleto, value)
        End Set
    End Property

    Private _Situacao_VEF As String
    Public Property Situacao_VEF As String
        Get
            Return _Situacao_VEF
        End Get
        Set(value As String)
            SetProperty(_Situacao_VEF, value)
        End Set
    End Property

    Private _Arquivo_XML_Importado As String
    Public Property Arquivo_XML_Importado As String
        Get
            Return _Arquivo_XML_Importado
        End Get
        Set(value As String)
            SetProperty(_Arquivo_XML_Importado, value)
        End Set
    End Property

    Private _ICMS_Simples_Base_Somado As Decimal
    ''' <summary>The items' Simples Nacional ICMS credit bases summed.</summary>
    Public Property ICMS_Simples_Base_Somado As Decimal
        Get
            Return _ICMS_Simples_Base_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Simples_Base_Somado, value)
        End Set
    End Property

    Private _ICMS_Simples_Valor_Somado As Decimal
    ''' <summary>The items' Simples Nacional ICMS credits summed.</summary>
    Public Property ICMS_Simples_Valor_Somado As Decimal
        Get
            Return _ICMS_Simples_Valor_Somado
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Simples_Valor_Somado, value)
        End Set
    End Property

    ''' <summary>The customer of the movement (Ordem_Cli_For), as its link card names it.</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public ReadOnly Property Ordem_Cliente As Integer
        Get
            Return Ordem_Cli_For
        End Get
    End Property

    ''' <summary>The commissioned party of the movement: the first one its items name (read with the movement's link card).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Ordem_Comissionado As Integer

    ''' <summary>
    ''' The spreading of the movement's new discount or surcharge over its items, kept with the
    ''' movement while it is edited (its controller fills it; it lists the items' shares).
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Detalhe_Descontos_Sobre_Itens As Object

End Class
