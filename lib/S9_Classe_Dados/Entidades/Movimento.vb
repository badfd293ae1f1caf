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

    Private _Apagado As String
    Public Property Apagado As String
        Get
            Return _Apagado
        End Get
        Set(value As String)
            SetProperty(_Apagado, value)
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

    Private _Desefetivado_Financeiro As String
    Public Property Desefetivado_Financeiro As String
        Get
            Return _Desefetivado_Financeiro
        End Get
        Set(value As String)
            SetProperty(_Desefetivado_Financeiro, value)
        End Set
    End Property

    Private _Efetivado_Estoque As Decimal?
    Public Property Efetivado_Estoque As Decimal?
        Get
            Return _Efetivado_Estoque
        End Get
        Set(value As Decimal?)
            SetProperty(_Efetivado_Estoque, value)
        End Set
    End Property

    Private _Efetivado_Financeiro As String
    Public Property Efetivado_Financeiro As String
        Get
            Return _Efetivado_Financeiro
        End Get
        Set(value As String)
            SetProperty(_Efetivado_Financeiro, value)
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

    Private _Invalido As String
    Public Property Invalido As String
        Get
            Return _Invalido
        End Get
        Set(value As String)
            SetProperty(_Invalido, value)
        End Set
    End Property

    Private _Message As String
    Public Property Message As String
        Get
            Return _Message
        End Get
        Set(value As String)
            SetProperty(_Message, value)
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

    Private _Nome_Campo As String
    Public Property Nome_Campo As String
        Get
            Return _Nome_Campo
        End Get
        Set(value As String)
            SetProperty(_Nome_Campo, value)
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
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

    Private _Sequencia As Integer
    Public Property Sequencia As Integer
        Get
            Return _Sequencia
        End Get
        Set(value As Integer)
            SetProperty(_Sequencia, value)
        End Set
    End Property

    Private _Tipo_Operacao As String
    Public Property Tipo_Operacao As String
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Operacao, value)
        End Set
    End Property

End Class
