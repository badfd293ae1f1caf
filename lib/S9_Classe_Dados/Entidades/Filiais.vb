Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Filiais.
''' </summary>
Public Class Filiais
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

    Private _Cidade As String
    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(value As String)
            SetProperty(_Cidade, value)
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

    Private _Contabilista_Cidade As String
    Public Property Contabilista_Cidade As String
        Get
            Return _Contabilista_Cidade
        End Get
        Set(value As String)
            SetProperty(_Contabilista_Cidade, value)
        End Set
    End Property

    Private _Contabilista_UF As String
    Public Property Contabilista_UF As String
        Get
            Return _Contabilista_UF
        End Get
        Set(value As String)
            SetProperty(_Contabilista_UF, value)
        End Set
    End Property

    Private _Imagem_Fundo_Menu As String
    Public Property Imagem_Fundo_Menu As String
        Get
            Return _Imagem_Fundo_Menu
        End Get
        Set(value As String)
            SetProperty(_Imagem_Fundo_Menu, value)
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

    Private _Logotipo_Pequena As String
    Public Property Logotipo_Pequena As String
        Get
            Return _Logotipo_Pequena
        End Get
        Set(value As String)
            SetProperty(_Logotipo_Pequena, value)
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

    Private _Ordem_Cidade As Integer
    Public Property Ordem_Cidade As Integer
        Get
            Return _Ordem_Cidade
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cidade, value)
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

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

    Private _Utilizo_Modulos_Fiscais As Boolean
    Public Property Utilizo_Modulos_Fiscais As Boolean
        Get
            Return _Utilizo_Modulos_Fiscais
        End Get
        Set(value As Boolean)
            SetProperty(_Utilizo_Modulos_Fiscais, value)
        End Set
    End Property

    Private _CRT As Integer
    ''' <summary>The branch's tax regime code (CRT of the fiscal documents; 0: not informed).</summary>
    Public Property CRT As Integer
        Get
            Return _CRT
        End Get
        Set(value As Integer)
            SetProperty(_CRT, value)
        End Set
    End Property

    ''' <summary>The branch opts for the Simples Nacional (CRT 1).</summary>
    Public ReadOnly Property Optante_Simples As Boolean
        Get
            Return CRT = 1
        End Get
    End Property

    ''' <summary>
    ''' Settings the movement screens read from the branch that no column or settings screen holds: they stay off (no
    ''' limit on pre-sales, no itemised receipt, no branch ticket layouts, so the operation's or the user's choice applies).
    ''' </summary>
    Public ReadOnly Property Nao_Importar_PV_Valor_Maior As Boolean = False
    Public ReadOnly Property Nao_Importar_PV_Valor As Decimal = 0D
    Public ReadOnly Property Descriza_Comprovante_Padrao As Boolean = False
    Public ReadOnly Property Ordem_Layout_Impressao_Ticket_Entrada As Integer = 0
    Public ReadOnly Property Ordem_Layout_Impressao_Ticket_Saida As Integer = 0

    Private _Financeiro_Carencia As Integer
    Public Property Financeiro_Carencia As Integer
        Get
            Return _Financeiro_Carencia
        End Get
        Set(value As Integer)
            SetProperty(_Financeiro_Carencia, value)
        End Set
    End Property

    Private _Financeiro_Juros As Decimal
    Public Property Financeiro_Juros As Decimal
        Get
            Return _Financeiro_Juros
        End Get
        Set(value As Decimal)
            SetProperty(_Financeiro_Juros, value)
        End Set
    End Property

    Private _Financeiro_Multa As Decimal
    Public Property Financeiro_Multa As Decimal
        Get
            Return _Financeiro_Multa
        End Get
        Set(value As Decimal)
            SetProperty(_Financeiro_Multa, value)
        End Set
    End Property

    Private _Financeiro_Trabalha_Credito_Cliente As Boolean
    Public Property Financeiro_Trabalha_Credito_Cliente As Boolean
        Get
            Return _Financeiro_Trabalha_Credito_Cliente
        End Get
        Set(value As Boolean)
            SetProperty(_Financeiro_Trabalha_Credito_Cliente, value)
        End Set
    End Property

    ''' <summary>The branch's CNPJ (issuer of its fiscal documents).</summary>
    Private _CNPJ As String
    Public Property CNPJ As String
        Get
            Return _CNPJ
        End Get
        Set(value As String)
            SetProperty(_CNPJ, value)
        End Set
    End Property

    ''' <summary>The branch's state registration.</summary>
    Private _IE As String
    Public Property IE As String
        Get
            Return _IE
        End Get
        Set(value As String)
            SetProperty(_IE, value)
        End Set
    End Property

    ''' <summary>The issuing mode (tpEmis) of the branch's NF-e.</summary>
    Private _NFe_Tipo_Emissao As Integer
    Public Property NFe_Tipo_Emissao As Integer
        Get
            Return _NFe_Tipo_Emissao
        End Get
        Set(value As Integer)
            SetProperty(_NFe_Tipo_Emissao, value)
        End Set
    End Property

    ''' <summary>The issuing mode (tpEmis) of the branch's NFC-e.</summary>
    Private _NFCe_Tipo_Emissao As Integer
    Public Property NFCe_Tipo_Emissao As Integer
        Get
            Return _NFCe_Tipo_Emissao
        End Get
        Set(value As Integer)
            SetProperty(_NFCe_Tipo_Emissao, value)
        End Set
    End Property

    ''' <summary>The branch issues its notes in the production environment (otherwise in homologation).</summary>
    Private _NFe_Producao As Boolean
    Public Property NFe_Producao As Boolean
        Get
            Return _NFe_Producao
        End Get
        Set(value As Boolean)
            SetProperty(_NFe_Producao, value)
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

    Private _Exibe_Liberacao_Data_Anterior As Boolean
    Public Property Exibe_Liberacao_Data_Anterior As Boolean
        Get
            Return _Exibe_Liberacao_Data_Anterior
        End Get
        Set(value As Boolean)
            SetProperty(_Exibe_Liberacao_Data_Anterior, value)
        End Set
    End Property

    Private _Nao_Avisar_Saidas_Abertas_Ao_Sair As Boolean
    Public Property Nao_Avisar_Saidas_Abertas_Ao_Sair As Boolean
        Get
            Return _Nao_Avisar_Saidas_Abertas_Ao_Sair
        End Get
        Set(value As Boolean)
            SetProperty(_Nao_Avisar_Saidas_Abertas_Ao_Sair, value)
        End Set
    End Property

    Private _Verificar_Conexao_Internet As Boolean
    Public Property Verificar_Conexao_Internet As Boolean
        Get
            Return _Verificar_Conexao_Internet
        End Get
        Set(value As Boolean)
            SetProperty(_Verificar_Conexao_Internet, value)
        End Set
    End Property

    Private _Nao_Gravar_Log As Boolean
    Public Property Nao_Gravar_Log As Boolean
        Get
            Return _Nao_Gravar_Log
        End Get
        Set(value As Boolean)
            SetProperty(_Nao_Gravar_Log, value)
        End Set
    End Property

    Private _Gravar_Log As Boolean
    Public Property Gravar_Log As Boolean
        Get
            Return _Gravar_Log
        End Get
        Set(value As Boolean)
            SetProperty(_Gravar_Log, value)
        End Set
    End Property

    Private _Gravar_Log_Mais_Detalhado As Boolean
    Public Property Gravar_Log_Mais_Detalhado As Boolean
        Get
            Return _Gravar_Log_Mais_Detalhado
        End Get
        Set(value As Boolean)
            SetProperty(_Gravar_Log_Mais_Detalhado, value)
        End Set
    End Property

    Private _Somente_Dias_Abertos As Boolean
    Public Property Somente_Dias_Abertos As Boolean
        Get
            Return _Somente_Dias_Abertos
        End Get
        Set(value As Boolean)
            SetProperty(_Somente_Dias_Abertos, value)
        End Set
    End Property

    Private _Apenas_Permite_Entrar_Data_Servidor As Boolean
    Public Property Apenas_Permite_Entrar_Data_Servidor As Boolean
        Get
            Return _Apenas_Permite_Entrar_Data_Servidor
        End Get
        Set(value As Boolean)
            SetProperty(_Apenas_Permite_Entrar_Data_Servidor, value)
        End Set
    End Property

    Private _Gravar_Custo_Medio_Estoque_Todas_Filiais As Boolean
    Public Property Gravar_Custo_Medio_Estoque_Todas_Filiais As Boolean
        Get
            Return _Gravar_Custo_Medio_Estoque_Todas_Filiais
        End Get
        Set(value As Boolean)
            SetProperty(_Gravar_Custo_Medio_Estoque_Todas_Filiais, value)
        End Set
    End Property

    Private _Busca_Cidade_SetaBaixo As Boolean
    Public Property Busca_Cidade_SetaBaixo As Boolean
        Get
            Return _Busca_Cidade_SetaBaixo
        End Get
        Set(value As Boolean)
            SetProperty(_Busca_Cidade_SetaBaixo, value)
        End Set
    End Property

    Private _Financeiro_Credito_Cliente As Boolean
    Public Property Financeiro_Credito_Cliente As Boolean
        Get
            Return _Financeiro_Credito_Cliente
        End Get
        Set(value As Boolean)
            SetProperty(_Financeiro_Credito_Cliente, value)
        End Set
    End Property

    Private _Financeiro_Nao_Gerar_Conta_Saidas As Boolean
    Public Property Financeiro_Nao_Gerar_Conta_Saidas As Boolean
        Get
            Return _Financeiro_Nao_Gerar_Conta_Saidas
        End Get
        Set(value As Boolean)
            SetProperty(_Financeiro_Nao_Gerar_Conta_Saidas, value)
        End Set
    End Property

    Private _Ordem_Custo As Integer
    Public Property Ordem_Custo As Integer
        Get
            Return _Ordem_Custo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Custo, value)
        End Set
    End Property

    Private _Ordem_Custo_Medio As Integer
    Public Property Ordem_Custo_Medio As Integer
        Get
            Return _Ordem_Custo_Medio
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Custo_Medio, value)
        End Set
    End Property

    Private _Financeiro_Qtde_Dias_Cheque As Integer
    Public Property Financeiro_Qtde_Dias_Cheque As Integer
        Get
            Return _Financeiro_Qtde_Dias_Cheque
        End Get
        Set(value As Integer)
            SetProperty(_Financeiro_Qtde_Dias_Cheque, value)
        End Set
    End Property

    Private _Financeiro_Desconto As Decimal
    Public Property Financeiro_Desconto As Decimal
        Get
            Return _Financeiro_Desconto
        End Get
        Set(value As Decimal)
            SetProperty(_Financeiro_Desconto, value)
        End Set
    End Property

    Private _Ordem_Operacao_Estadual As Integer
    Public Property Ordem_Operacao_Estadual As Integer
        Get
            Return _Ordem_Operacao_Estadual
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao_Estadual, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Compra As Integer
    Public Property Ordem_Funcionario_Compra As Integer
        Get
            Return _Ordem_Funcionario_Compra
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Compra, value)
        End Set
    End Property

    Private _Nome_Computador_Atualizacao_Automatica As String = ""
    Public Property Nome_Computador_Atualizacao_Automatica As String
        Get
            Return _Nome_Computador_Atualizacao_Automatica
        End Get
        Set(value As String)
            SetProperty(_Nome_Computador_Atualizacao_Automatica, value)
        End Set
    End Property

    Private _Endereco As String = ""
    Public Property Endereco As String
        Get
            Return _Endereco
        End Get
        Set(value As String)
            SetProperty(_Endereco, value)
        End Set
    End Property

    Private _Bairro As String = ""
    Public Property Bairro As String
        Get
            Return _Bairro
        End Get
        Set(value As String)
            SetProperty(_Bairro, value)
        End Set
    End Property

    Private _CEP As String = ""
    Public Property CEP As String
        Get
            Return _CEP
        End Get
        Set(value As String)
            SetProperty(_CEP, value)
        End Set
    End Property

    Private _Contabilista_Endereco As String = ""
    Public Property Contabilista_Endereco As String
        Get
            Return _Contabilista_Endereco
        End Get
        Set(value As String)
            SetProperty(_Contabilista_Endereco, value)
        End Set
    End Property

    Private _Contabilista_Bairro As String = ""
    Public Property Contabilista_Bairro As String
        Get
            Return _Contabilista_Bairro
        End Get
        Set(value As String)
            SetProperty(_Contabilista_Bairro, value)
        End Set
    End Property

    Private _Contabilista_CEP As String = ""
    Public Property Contabilista_CEP As String
        Get
            Return _Contabilista_CEP
        End Get
        Set(value As String)
            SetProperty(_Contabilista_CEP, value)
        End Set
    End Property

    Private _Contabilista_CEP_Caixa_Postal As String = ""
    Public Property Contabilista_CEP_Caixa_Postal As String
        Get
            Return _Contabilista_CEP_Caixa_Postal
        End Get
        Set(value As String)
            SetProperty(_Contabilista_CEP_Caixa_Postal, value)
        End Set
    End Property

    Private _Contabilista_Cod_IBGE_Cidade As String = ""
    Public Property Contabilista_Cod_IBGE_Cidade As String
        Get
            Return _Contabilista_Cod_IBGE_Cidade
        End Get
        Set(value As String)
            SetProperty(_Contabilista_Cod_IBGE_Cidade, value)
        End Set
    End Property

    Private _Contabilista_Cod_IBGE_UF As String = ""
    Public Property Contabilista_Cod_IBGE_UF As String
        Get
            Return _Contabilista_Cod_IBGE_UF
        End Get
        Set(value As String)
            SetProperty(_Contabilista_Cod_IBGE_UF, value)
        End Set
    End Property

    Private _NFCe_Logotipo_Danfe As String = ""
    Public Property NFCe_Logotipo_Danfe As String
        Get
            Return _NFCe_Logotipo_Danfe
        End Get
        Set(value As String)
            SetProperty(_NFCe_Logotipo_Danfe, value)
        End Set
    End Property

    Private _SAT_Assinatura As String = ""
    Public Property SAT_Assinatura As String
        Get
            Return _SAT_Assinatura
        End Get
        Set(value As String)
            SetProperty(_SAT_Assinatura, value)
        End Set
    End Property

    Private _Cor_Linhas_Relatorios As String = ""
    Public Property Cor_Linhas_Relatorios As String
        Get
            Return _Cor_Linhas_Relatorios
        End Get
        Set(value As String)
            SetProperty(_Cor_Linhas_Relatorios, value)
        End Set
    End Property

    ' Address phone and number (the duplicate and receipt prints read them).
    Private _Telefone As String
    Public Property Telefone As String
        Get
            Return _Telefone
        End Get
        Set(value As String)
            SetProperty(_Telefone, value)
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

    ' The names the exit screens take (Venda Rápida, Saídas 1 to 3; blank: the screen's own name).
    Private _Nome_Venda_Rapida As String
    Public Property Nome_Venda_Rapida As String
        Get
            Return _Nome_Venda_Rapida
        End Get
        Set(value As String)
            SetProperty(_Nome_Venda_Rapida, value)
        End Set
    End Property

    Private _Nome_Saidas_1 As String
    Public Property Nome_Saidas_1 As String
        Get
            Return _Nome_Saidas_1
        End Get
        Set(value As String)
            SetProperty(_Nome_Saidas_1, value)
        End Set
    End Property

    Private _Nome_Saidas_2 As String
    Public Property Nome_Saidas_2 As String
        Get
            Return _Nome_Saidas_2
        End Get
        Set(value As String)
            SetProperty(_Nome_Saidas_2, value)
        End Set
    End Property

    Private _Nome_Saidas_3 As String
    Public Property Nome_Saidas_3 As String
        Get
            Return _Nome_Saidas_3
        End Get
        Set(value As String)
            SetProperty(_Nome_Saidas_3, value)
        End Set
    End Property

    ' Whether the operations of pre-sales of the branch may be effected (move the stock).
    Private _Permitir_Efetivar_PV As Boolean
    Public Property Permitir_Efetivar_PV As Boolean
        Get
            Return _Permitir_Efetivar_PV
        End Get
        Set(value As Boolean)
            SetProperty(_Permitir_Efetivar_PV, value)
        End Set
    End Property

    ' The e-mail server the titles withdrawn from protest are sent with (chosen on the screen, not stored).
    Private _Configuracao_Email_Retirar_Titulo As Configuracoes_Email
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Configuracao_Email_Retirar_Titulo As Configuracoes_Email
        Get
            Return _Configuracao_Email_Retirar_Titulo
        End Get
        Set(value As Configuracoes_Email)
            SetProperty(_Configuracao_Email_Retirar_Titulo, value)
        End Set
    End Property

    ' The company name of the branch (the name the branch's e-mails go under).
    Private _Razao_Social As String
    Public Property Razao_Social As String
        Get
            Return _Razao_Social
        End Get
        Set(value As String)
            SetProperty(_Razao_Social, value)
        End Set
    End Property

    ' The address complements of the branch (its other addresses, each named by Nome_Localidade).
    Private _Complementos_Endereco As ICollection(Of Filial_Complemento_Endereco) = New List(Of Filial_Complemento_Endereco)
    Public Property Complementos_Endereco As ICollection(Of Filial_Complemento_Endereco)
        Get
            Return _Complementos_Endereco
        End Get
        Set(value As ICollection(Of Filial_Complemento_Endereco))
            SetProperty(_Complementos_Endereco, value)
        End Set
    End Property

    ' The NFC-e token (CSC) and its identifier given by the state's tax office (the NFC-e tab).
    Private _NFCe_Token As String
    Public Property NFCe_Token As String
        Get
            Return _NFCe_Token
        End Get
        Set(value As String)
            SetProperty(_NFCe_Token, value)
        End Set
    End Property

    Private _NFCe_Id_Token As String
    Public Property NFCe_Id_Token As String
        Get
            Return _NFCe_Id_Token
        End Get
        Set(value As String)
            SetProperty(_NFCe_Id_Token, value)
        End Set
    End Property

End Class
