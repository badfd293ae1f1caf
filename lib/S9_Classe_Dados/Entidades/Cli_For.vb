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

    ' The RG of a person; of a company, its state registration (IE), which its NF-e carry.
    Private _RG As String
    Public Property RG As String
        Get
            Return _RG
        End Get
        Set(value As String)
            SetProperty(_RG, value)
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

    Private _Frete As String
    Public Property Frete As String
        Get
            Return _Frete
        End Get
        Set(value As String)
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

    Private _Conta_Fecha_Dia As Integer
    ''' <summary>The day of the month the customer's tab account closes (0: none).</summary>
    Public Property Conta_Fecha_Dia As Integer
        Get
            Return _Conta_Fecha_Dia
        End Get
        Set(value As Integer)
            SetProperty(_Conta_Fecha_Dia, value)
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

    ' The credit form (the register's Crédito tab): work, personal data and spouse.
    Private _Empresa_Trabalho As String
    Public Property Empresa_Trabalho As String
        Get
            Return _Empresa_Trabalho
        End Get
        Set(value As String)
            SetProperty(_Empresa_Trabalho, value)
        End Set
    End Property

    Private _Cargo As String
    Public Property Cargo As String
        Get
            Return _Cargo
        End Get
        Set(value As String)
            SetProperty(_Cargo, value)
        End Set
    End Property

    Private _Telefone_Trabalho As String
    Public Property Telefone_Trabalho As String
        Get
            Return _Telefone_Trabalho
        End Get
        Set(value As String)
            SetProperty(_Telefone_Trabalho, value)
        End Set
    End Property

    Private _Salario As Decimal
    Public Property Salario As Decimal
        Get
            Return _Salario
        End Get
        Set(value As Decimal)
            SetProperty(_Salario, value)
        End Set
    End Property

    Private _Data_Contratacao As Date?
    Public Property Data_Contratacao As Date?
        Get
            Return _Data_Contratacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Contratacao, value)
        End Set
    End Property

    Private _Naturalidade As String
    Public Property Naturalidade As String
        Get
            Return _Naturalidade
        End Get
        Set(value As String)
            SetProperty(_Naturalidade, value)
        End Set
    End Property

    Private _Estado_Civil As String
    Public Property Estado_Civil As String
        Get
            Return _Estado_Civil
        End Get
        Set(value As String)
            SetProperty(_Estado_Civil, value)
        End Set
    End Property

    Private _Data_Nascimento As Date?
    Public Property Data_Nascimento As Date?
        Get
            Return _Data_Nascimento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Nascimento, value)
        End Set
    End Property

    Private _Tipo_Residencia As String
    Public Property Tipo_Residencia As String
        Get
            Return _Tipo_Residencia
        End Get
        Set(value As String)
            SetProperty(_Tipo_Residencia, value)
        End Set
    End Property

    Private _Tempo_Residencia As String
    Public Property Tempo_Residencia As String
        Get
            Return _Tempo_Residencia
        End Get
        Set(value As String)
            SetProperty(_Tempo_Residencia, value)
        End Set
    End Property

    Private _Sexo As String
    Public Property Sexo As String
        Get
            Return _Sexo
        End Get
        Set(value As String)
            SetProperty(_Sexo, value)
        End Set
    End Property

    Private _RG_Expedido_Por As String
    Public Property RG_Expedido_Por As String
        Get
            Return _RG_Expedido_Por
        End Get
        Set(value As String)
            SetProperty(_RG_Expedido_Por, value)
        End Set
    End Property

    Private _RG_Expedido_Em As Date?
    Public Property RG_Expedido_Em As Date?
        Get
            Return _RG_Expedido_Em
        End Get
        Set(value As Date?)
            SetProperty(_RG_Expedido_Em, value)
        End Set
    End Property

    Private _Nome_Pai As String
    Public Property Nome_Pai As String
        Get
            Return _Nome_Pai
        End Get
        Set(value As String)
            SetProperty(_Nome_Pai, value)
        End Set
    End Property

    Private _Nome_Mae As String
    Public Property Nome_Mae As String
        Get
            Return _Nome_Mae
        End Get
        Set(value As String)
            SetProperty(_Nome_Mae, value)
        End Set
    End Property

    Private _Obs_Credito As String
    Public Property Obs_Credito As String
        Get
            Return _Obs_Credito
        End Get
        Set(value As String)
            SetProperty(_Obs_Credito, value)
        End Set
    End Property

    Private _Conjuge As String
    Public Property Conjuge As String
        Get
            Return _Conjuge
        End Get
        Set(value As String)
            SetProperty(_Conjuge, value)
        End Set
    End Property

    Private _Conjuge_Nascimento As Date?
    Public Property Conjuge_Nascimento As Date?
        Get
            Return _Conjuge_Nascimento
        End Get
        Set(value As Date?)
            SetProperty(_Conjuge_Nascimento, value)
        End Set
    End Property

    Private _Conjuge_Empresa As String
    Public Property Conjuge_Empresa As String
        Get
            Return _Conjuge_Empresa
        End Get
        Set(value As String)
            SetProperty(_Conjuge_Empresa, value)
        End Set
    End Property

    Private _Conjuge_Salario As Decimal
    Public Property Conjuge_Salario As Decimal
        Get
            Return _Conjuge_Salario
        End Get
        Set(value As Decimal)
            SetProperty(_Conjuge_Salario, value)
        End Set
    End Property

    Private _Conjuge_Contratacao As Date?
    Public Property Conjuge_Contratacao As Date?
        Get
            Return _Conjuge_Contratacao
        End Get
        Set(value As Date?)
            SetProperty(_Conjuge_Contratacao, value)
        End Set
    End Property

    Private _Conjuge_Cargo As String
    Public Property Conjuge_Cargo As String
        Get
            Return _Conjuge_Cargo
        End Get
        Set(value As String)
            SetProperty(_Conjuge_Cargo, value)
        End Set
    End Property

    Private _Conjuge_Telefone As String
    Public Property Conjuge_Telefone As String
        Get
            Return _Conjuge_Telefone
        End Get
        Set(value As String)
            SetProperty(_Conjuge_Telefone, value)
        End Set
    End Property

    Private _Conjuge_CPF As String
    Public Property Conjuge_CPF As String
        Get
            Return _Conjuge_CPF
        End Get
        Set(value As String)
            SetProperty(_Conjuge_CPF, value)
        End Set
    End Property

    ' The company data (the register's Empresarial tab).
    Private _Data_Fundacao As Date?
    Public Property Data_Fundacao As Date?
        Get
            Return _Data_Fundacao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Fundacao, value)
        End Set
    End Property

    Private _Capital_Social As Decimal
    Public Property Capital_Social As Decimal
        Get
            Return _Capital_Social
        End Get
        Set(value As Decimal)
            SetProperty(_Capital_Social, value)
        End Set
    End Property

    Private _Quadro_Societario As String
    Public Property Quadro_Societario As String
        Get
            Return _Quadro_Societario
        End Get
        Set(value As String)
            SetProperty(_Quadro_Societario, value)
        End Set
    End Property

    Private _Referencias_Cli_For As String
    Public Property Referencias_Cli_For As String
        Get
            Return _Referencias_Cli_For
        End Get
        Set(value As String)
            SetProperty(_Referencias_Cli_For, value)
        End Set
    End Property

    Private _Consultas_Credito As String
    Public Property Consultas_Credito As String
        Get
            Return _Consultas_Credito
        End Get
        Set(value As String)
            SetProperty(_Consultas_Credito, value)
        End Set
    End Property

    Private _Outras_Informacoes As String
    Public Property Outras_Informacoes As String
        Get
            Return _Outras_Informacoes
        End Get
        Set(value As String)
            SetProperty(_Outras_Informacoes, value)
        End Set
    End Property

    ' The extra data (the register's Adicionais tab); Somente_Filial: the register is of its branch only.
    Private _Somente_Filial As Boolean
    Public Property Somente_Filial As Boolean
        Get
            Return _Somente_Filial
        End Get
        Set(value As Boolean)
            SetProperty(_Somente_Filial, value)
        End Set
    End Property

    Private _Inscricao_Municipal As String
    Public Property Inscricao_Municipal As String
        Get
            Return _Inscricao_Municipal
        End Get
        Set(value As String)
            SetProperty(_Inscricao_Municipal, value)
        End Set
    End Property

    Private _Contabilidade As String
    Public Property Contabilidade As String
        Get
            Return _Contabilidade
        End Get
        Set(value As String)
            SetProperty(_Contabilidade, value)
        End Set
    End Property

    Private _Suframa As String
    Public Property Suframa As String
        Get
            Return _Suframa
        End Get
        Set(value As String)
            SetProperty(_Suframa, value)
        End Set
    End Property

    Private _Tipo_Credito_Pis_Cofins As String
    Public Property Tipo_Credito_Pis_Cofins As String
        Get
            Return _Tipo_Credito_Pis_Cofins
        End Get
        Set(value As String)
            SetProperty(_Tipo_Credito_Pis_Cofins, value)
        End Set
    End Property

    Private _NIT As String
    Public Property NIT As String
        Get
            Return _NIT
        End Get
        Set(value As String)
            SetProperty(_NIT, value)
        End Set
    End Property

    Private _Home_Page As String
    Public Property Home_Page As String
        Get
            Return _Home_Page
        End Get
        Set(value As String)
            SetProperty(_Home_Page, value)
        End Set
    End Property

    Private _Campo_Extra1 As String
    Public Property Campo_Extra1 As String
        Get
            Return _Campo_Extra1
        End Get
        Set(value As String)
            SetProperty(_Campo_Extra1, value)
        End Set
    End Property

    Private _Campo_Extra2 As String
    Public Property Campo_Extra2 As String
        Get
            Return _Campo_Extra2
        End Get
        Set(value As String)
            SetProperty(_Campo_Extra2, value)
        End Set
    End Property

    Private _Campo_Extra3 As String
    Public Property Campo_Extra3 As String
        Get
            Return _Campo_Extra3
        End Get
        Set(value As String)
            SetProperty(_Campo_Extra3, value)
        End Set
    End Property

    Private _Comentarios As String
    Public Property Comentarios As String
        Get
            Return _Comentarios
        End Get
        Set(value As String)
            SetProperty(_Comentarios, value)
        End Set
    End Property

    ' The sellers' data (the register's Vendedores tab): the technicians and the seller's visits.
    Private _Ordem_Tecnico As Integer
    Public Property Ordem_Tecnico As Integer
        Get
            Return _Ordem_Tecnico
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tecnico, value)
        End Set
    End Property

    Private _Ordem_Tecnico2 As Integer
    Public Property Ordem_Tecnico2 As Integer
        Get
            Return _Ordem_Tecnico2
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tecnico2, value)
        End Set
    End Property

    Private _Tecnico_Exclusivo As Boolean
    Public Property Tecnico_Exclusivo As Boolean
        Get
            Return _Tecnico_Exclusivo
        End Get
        Set(value As Boolean)
            SetProperty(_Tecnico_Exclusivo, value)
        End Set
    End Property

    Private _Horario_Visita As TimeSpan?
    Public Property Horario_Visita As TimeSpan?
        Get
            Return _Horario_Visita
        End Get
        Set(value As TimeSpan?)
            SetProperty(_Horario_Visita, value)
        End Set
    End Property

    Private _Visita_Segunda As Boolean
    Public Property Visita_Segunda As Boolean
        Get
            Return _Visita_Segunda
        End Get
        Set(value As Boolean)
            SetProperty(_Visita_Segunda, value)
        End Set
    End Property

    Private _Visita_Terca As Boolean
    Public Property Visita_Terca As Boolean
        Get
            Return _Visita_Terca
        End Get
        Set(value As Boolean)
            SetProperty(_Visita_Terca, value)
        End Set
    End Property

    Private _Visita_Quarta As Boolean
    Public Property Visita_Quarta As Boolean
        Get
            Return _Visita_Quarta
        End Get
        Set(value As Boolean)
            SetProperty(_Visita_Quarta, value)
        End Set
    End Property

    Private _Visita_Quinta As Boolean
    Public Property Visita_Quinta As Boolean
        Get
            Return _Visita_Quinta
        End Get
        Set(value As Boolean)
            SetProperty(_Visita_Quinta, value)
        End Set
    End Property

    Private _Visita_Sexta As Boolean
    Public Property Visita_Sexta As Boolean
        Get
            Return _Visita_Sexta
        End Get
        Set(value As Boolean)
            SetProperty(_Visita_Sexta, value)
        End Set
    End Property

    Private _Visita_Sabado As Boolean
    Public Property Visita_Sabado As Boolean
        Get
            Return _Visita_Sabado
        End Get
        Set(value As Boolean)
            SetProperty(_Visita_Sabado, value)
        End Set
    End Property

    Private _Visita_Domingo As Boolean
    Public Property Visita_Domingo As Boolean
        Get
            Return _Visita_Domingo
        End Get
        Set(value As Boolean)
            SetProperty(_Visita_Domingo, value)
        End Set
    End Property

End Class
