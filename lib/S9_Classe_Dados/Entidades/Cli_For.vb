Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Cli_For.
''' </summary>
Public Class Cli_For
    Inherits Cli_For_Movimento

    Private _Alteracoes_Off_Line As String
    Public Property Alteracoes_Off_Line As String
        Get
            Return _Alteracoes_Off_Line
        End Get
        Set(value As String)
            SetProperty(_Alteracoes_Off_Line, value)
        End Set
    End Property

    Private _Autoriza_Recebimento_Email_Marketing As Boolean
    Public Property Autoriza_Recebimento_Email_Marketing As Boolean
        Get
            Return _Autoriza_Recebimento_Email_Marketing
        End Get
        Set(value As Boolean)
            SetProperty(_Autoriza_Recebimento_Email_Marketing, value)
        End Set
    End Property

    Private _Bairro As String
    Public Property Bairro As String
        Get
            Return _Bairro
        End Get
        Set(value As String)
            SetProperty(_Bairro, value)
        End Set
    End Property

    Private _Bairro_Cob As String
    Public Property Bairro_Cob As String
        Get
            Return _Bairro_Cob
        End Get
        Set(value As String)
            SetProperty(_Bairro_Cob, value)
        End Set
    End Property

    Private _Bairro_Entr As String
    Public Property Bairro_Entr As String
        Get
            Return _Bairro_Entr
        End Get
        Set(value As String)
            SetProperty(_Bairro_Entr, value)
        End Set
    End Property

    Private _Bloqueado As Boolean
    Public Property Bloqueado As Boolean
        Get
            Return _Bloqueado
        End Get
        Set(value As Boolean)
            SetProperty(_Bloqueado, value)
        End Set
    End Property

    Private _CEP As String
    Public Property CEP As String
        Get
            Return _CEP
        End Get
        Set(value As String)
            SetProperty(_CEP, value)
        End Set
    End Property

    Private _CEP_Cob As String
    Public Property CEP_Cob As String
        Get
            Return _CEP_Cob
        End Get
        Set(value As String)
            SetProperty(_CEP_Cob, value)
        End Set
    End Property

    Private _CEP_Entr As String
    Public Property CEP_Entr As String
        Get
            Return _CEP_Entr
        End Get
        Set(value As String)
            SetProperty(_CEP_Entr, value)
        End Set
    End Property

    Private _CNPJ As String
    Public Property CNPJ As String
        Get
            Return _CNPJ
        End Get
        Set(value As String)
            SetProperty(_CNPJ, value)
        End Set
    End Property

    Private _CPF As String
    Public Property CPF As String
        Get
            Return _CPF
        End Get
        Set(value As String)
            SetProperty(_CPF, value)
        End Set
    End Property

    Private _Cidade As String
    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(value As String)
            SetProperty(_Cidade, value)
        End Set
    End Property

    Private _Cidade_Cob As String
    Public Property Cidade_Cob As String
        Get
            Return _Cidade_Cob
        End Get
        Set(value As String)
            SetProperty(_Cidade_Cob, value)
        End Set
    End Property

    Private _Cidade_Entr As String
    Public Property Cidade_Entr As String
        Get
            Return _Cidade_Entr
        End Get
        Set(value As String)
            SetProperty(_Cidade_Entr, value)
        End Set
    End Property

    Private _Cliente_Balcao As Boolean
    Public Property Cliente_Balcao As Boolean
        Get
            Return _Cliente_Balcao
        End Get
        Set(value As Boolean)
            SetProperty(_Cliente_Balcao, value)
        End Set
    End Property

    Private _Comentarios_Gerente As String
    Public Property Comentarios_Gerente As String
        Get
            Return _Comentarios_Gerente
        End Get
        Set(value As String)
            SetProperty(_Comentarios_Gerente, value)
        End Set
    End Property

    Private _Complemento As String
    Public Property Complemento As String
        Get
            Return _Complemento
        End Get
        Set(value As String)
            SetProperty(_Complemento, value)
        End Set
    End Property

    Private _Compra_Cartao_Convenio As Boolean
    Public Property Compra_Cartao_Convenio As Boolean
        Get
            Return _Compra_Cartao_Convenio
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Cartao_Convenio, value)
        End Set
    End Property

    Private _Compra_Cartao_Credito As Decimal
    Public Property Compra_Cartao_Credito As Decimal
        Get
            Return _Compra_Cartao_Credito
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Cartao_Credito, value)
        End Set
    End Property

    Private _Compra_Cartao_Debito As Decimal
    Public Property Compra_Cartao_Debito As Decimal
        Get
            Return _Compra_Cartao_Debito
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Cartao_Debito, value)
        End Set
    End Property

    Private _Compra_Cheque As Boolean
    Public Property Compra_Cheque As Boolean
        Get
            Return _Compra_Cheque
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Cheque, value)
        End Set
    End Property

    Private _Compra_Cheque_Pre As Boolean
    Public Property Compra_Cheque_Pre As Boolean
        Get
            Return _Compra_Cheque_Pre
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Cheque_Pre, value)
        End Set
    End Property

    Private _Compra_Parcelado_Boleto As Boolean
    Public Property Compra_Parcelado_Boleto As Boolean
        Get
            Return _Compra_Parcelado_Boleto
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Parcelado_Boleto, value)
        End Set
    End Property

    Private _Compra_Parcelado_Carne As Boolean
    Public Property Compra_Parcelado_Carne As Boolean
        Get
            Return _Compra_Parcelado_Carne
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Parcelado_Carne, value)
        End Set
    End Property

    Private _Compra_Parcelado_Carteira As Boolean
    Public Property Compra_Parcelado_Carteira As Boolean
        Get
            Return _Compra_Parcelado_Carteira
        End Get
        Set(value As Boolean)
            SetProperty(_Compra_Parcelado_Carteira, value)
        End Set
    End Property

    Private _Desconto As Decimal
    Public Property Desconto As Decimal
        Get
            Return _Desconto
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto, value)
        End Set
    End Property

    Private _Endereco As String
    Public Property Endereco As String
        Get
            Return _Endereco
        End Get
        Set(value As String)
            SetProperty(_Endereco, value)
        End Set
    End Property

    Private _Endereco_Cob As String
    Public Property Endereco_Cob As String
        Get
            Return _Endereco_Cob
        End Get
        Set(value As String)
            SetProperty(_Endereco_Cob, value)
        End Set
    End Property

    Private _Endereco_Entr As String
    Public Property Endereco_Entr As String
        Get
            Return _Endereco_Entr
        End Get
        Set(value As String)
            SetProperty(_Endereco_Entr, value)
        End Set
    End Property

    Private _Estado_Cob As String
    Public Property Estado_Cob As String
        Get
            Return _Estado_Cob
        End Get
        Set(value As String)
            SetProperty(_Estado_Cob, value)
        End Set
    End Property

    Private _Estado_Entr As String
    Public Property Estado_Entr As String
        Get
            Return _Estado_Entr
        End Get
        Set(value As String)
            SetProperty(_Estado_Entr, value)
        End Set
    End Property

    Private _Fisica_Juridica As String
    Public Property Fisica_Juridica As String
        Get
            Return _Fisica_Juridica
        End Get
        Set(value As String)
            SetProperty(_Fisica_Juridica, value)
        End Set
    End Property

    Private _Fisica_Juridica_Tipo As String
    Public Property Fisica_Juridica_Tipo As String
        Get
            Return _Fisica_Juridica_Tipo
        End Get
        Set(value As String)
            SetProperty(_Fisica_Juridica_Tipo, value)
        End Set
    End Property

    Private _Frete As Decimal
    Public Property Frete As Decimal
        Get
            Return _Frete
        End Get
        Set(value As Decimal)
            SetProperty(_Frete, value)
        End Set
    End Property

    Private _Instrucao1 As String
    Public Property Instrucao1 As String
        Get
            Return _Instrucao1
        End Get
        Set(value As String)
            SetProperty(_Instrucao1, value)
        End Set
    End Property

    Private _Instrucao2 As String
    Public Property Instrucao2 As String
        Get
            Return _Instrucao2
        End Get
        Set(value As String)
            SetProperty(_Instrucao2, value)
        End Set
    End Property

    Private _Limite_Credito As Decimal
    Public Property Limite_Credito As Decimal
        Get
            Return _Limite_Credito
        End Get
        Set(value As Decimal)
            SetProperty(_Limite_Credito, value)
        End Set
    End Property

    Private _Limite_Credito_Validade As Date?
    Public Property Limite_Credito_Validade As Date?
        Get
            Return _Limite_Credito_Validade
        End Get
        Set(value As Date?)
            SetProperty(_Limite_Credito_Validade, value)
        End Set
    End Property

    Private _Mensagem_Boleto As String
    Public Property Mensagem_Boleto As String
        Get
            Return _Mensagem_Boleto
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Boleto, value)
        End Set
    End Property

    Private _Mensagem_Boleto_Laser As String
    Public Property Mensagem_Boleto_Laser As String
        Get
            Return _Mensagem_Boleto_Laser
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Boleto_Laser, value)
        End Set
    End Property

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
        End Set
    End Property

    Private _Ordem_Cidade As Integer
    Public Property Ordem_Cidade As Integer
        Get
            Return _Ordem_Cidade
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cidade, value)
        End Set
    End Property

    ''' <summary>The class of customers the row belongs to (Cli_For_Classes).</summary>
    Private _Ordem_Classe As Integer
    Public Property Ordem_Classe As Integer
        Get
            Return _Ordem_Classe
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe, value)
        End Set
    End Property

    Private _Ordem_Conta_Cobranca As Integer
    Public Property Ordem_Conta_Cobranca As Integer
        Get
            Return _Ordem_Conta_Cobranca
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Cobranca, value)
        End Set
    End Property

    Private _Ordem_Operacao_Padrao_Entrada As Integer
    Public Property Ordem_Operacao_Padrao_Entrada As Integer
        Get
            Return _Ordem_Operacao_Padrao_Entrada
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao_Padrao_Entrada, value)
        End Set
    End Property

    Private _Ordem_Operacao_Padrao_Saida As Integer
    Public Property Ordem_Operacao_Padrao_Saida As Integer
        Get
            Return _Ordem_Operacao_Padrao_Saida
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao_Padrao_Saida, value)
        End Set
    End Property

    Private _Ordem_Tabelas_Preco As Integer
    Public Property Ordem_Tabelas_Preco As Integer
        Get
            Return _Ordem_Tabelas_Preco
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabelas_Preco, value)
        End Set
    End Property

    Private _Ordem_Transportadora As Integer
    Public Property Ordem_Transportadora As Integer
        Get
            Return _Ordem_Transportadora
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Transportadora, value)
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

    Private _Regime_Tributario As String
    Public Property Regime_Tributario As String
        Get
            Return _Regime_Tributario
        End Get
        Set(value As String)
            SetProperty(_Regime_Tributario, value)
        End Set
    End Property

    Private _Sem_Mala_Direta As Boolean
    Public Property Sem_Mala_Direta As Boolean
        Get
            Return _Sem_Mala_Direta
        End Get
        Set(value As Boolean)
            SetProperty(_Sem_Mala_Direta, value)
        End Set
    End Property

    Private _Tem_Conta As Boolean
    Public Property Tem_Conta As Boolean
        Get
            Return _Tem_Conta
        End Get
        Set(value As Boolean)
            SetProperty(_Tem_Conta, value)
        End Set
    End Property

    Private _Texto_Venda As String
    Public Property Texto_Venda As String
        Get
            Return _Texto_Venda
        End Get
        Set(value As String)
            SetProperty(_Texto_Venda, value)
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

    Private _Usar_Impostos_Simples_Nacional As Boolean
    Public Property Usar_Impostos_Simples_Nacional As Boolean
        Get
            Return _Usar_Impostos_Simples_Nacional
        End Get
        Set(value As Boolean)
            SetProperty(_Usar_Impostos_Simples_Nacional, value)
        End Set
    End Property

    Private _Vendedor_Exclusivo As Boolean
    Public Property Vendedor_Exclusivo As Boolean
        Get
            Return _Vendedor_Exclusivo
        End Get
        Set(value As Boolean)
            SetProperty(_Vendedor_Exclusivo, value)
        End Set
    End Property

    Private _Status As Integer
    Public Property Status As Integer
        Get
            Return _Status
        End Get
        Set(value As Integer)
            SetProperty(_Status, value)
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

    Private _Status_SPC As Integer
    Public Property Status_SPC As Integer
        Get
            Return _Status_SPC
        End Get
        Set(value As Integer)
            SetProperty(_Status_SPC, value)
        End Set
    End Property

    Private _Ultima_Alteracao As Date?
    Public Property Ultima_Alteracao As Date?
        Get
            Return _Ultima_Alteracao
        End Get
        Set(value As Date?)
            SetProperty(_Ultima_Alteracao, value)
        End Set
    End Property

    Private _Optante_Simples_Nacional As Boolean
    Public Property Optante_Simples_Nacional As Boolean
        Get
            Return _Optante_Simples_Nacional
        End Get
        Set(value As Boolean)
            SetProperty(_Optante_Simples_Nacional, value)
        End Set
    End Property

    Private _Ficha_Credito_Pendente As Boolean
    Public Property Ficha_Credito_Pendente As Boolean
        Get
            Return _Ficha_Credito_Pendente
        End Get
        Set(value As Boolean)
            SetProperty(_Ficha_Credito_Pendente, value)
        End Set
    End Property

End Class
