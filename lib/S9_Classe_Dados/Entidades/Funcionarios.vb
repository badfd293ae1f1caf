Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios.
''' </summary>
Public Class Funcionarios
    Inherits FuncionariosBase

    Private _Bairro As String
    Public Property Bairro As String
        Get
            Return _Bairro
        End Get
        Set(value As String)
            SetProperty(_Bairro, value)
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

    Private _Endereco As String
    Public Property Endereco As String
        Get
            Return _Endereco
        End Get
        Set(value As String)
            SetProperty(_Endereco, value)
        End Set
    End Property

    Private _Estado As String
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            SetProperty(_Estado, value)
        End Set
    End Property

    Private _Filial_Todas As Boolean
    Public Property Filial_Todas As Boolean
        Get
            Return _Filial_Todas
        End Get
        Set(value As Boolean)
            SetProperty(_Filial_Todas, value)
        End Set
    End Property

    Private _ID As Integer
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            SetProperty(_ID, value)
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

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Senha As String
    Public Property Senha As String
        Get
            Return _Senha
        End Get
        Set(value As String)
            SetProperty(_Senha, value)
        End Set
    End Property

    Private _Senha_Expirada As Boolean
    Public Property Senha_Expirada As Boolean
        Get
            Return _Senha_Expirada
        End Get
        Set(value As Boolean)
            SetProperty(_Senha_Expirada, value)
        End Set
    End Property

    Private _Superusuario As Boolean
    Public Property Superusuario As Boolean
        Get
            Return _Superusuario
        End Get
        Set(value As Boolean)
            SetProperty(_Superusuario, value)
        End Set
    End Property

    Private _Vendedor As Boolean
    Public Property Vendedor As Boolean
        Get
            Return _Vendedor
        End Get
        Set(value As Boolean)
            SetProperty(_Vendedor, value)
        End Set
    End Property

    Private _Tecnico As Boolean
    Public Property Tecnico As Boolean
        Get
            Return _Tecnico
        End Get
        Set(value As Boolean)
            SetProperty(_Tecnico, value)
        End Set
    End Property

    Private _Desconto_Maximo_Serv As Decimal
    Public Property Desconto_Maximo_Serv As Decimal
        Get
            Return _Desconto_Maximo_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Desconto_Maximo_Serv, value)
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

    Private _CPF As String
    Public Property CPF As String
        Get
            Return _CPF
        End Get
        Set(value As String)
            SetProperty(_CPF, value)
        End Set
    End Property

    Private _Permitir_Logar_Caixa_Padrao As Boolean
    Public Property Permitir_Logar_Caixa_Padrao As Boolean
        Get
            Return _Permitir_Logar_Caixa_Padrao
        End Get
        Set(value As Boolean)
            SetProperty(_Permitir_Logar_Caixa_Padrao, value)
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

    Private _Operacoes_Limitadas As Boolean
    Public Property Operacoes_Limitadas As Boolean
        Get
            Return _Operacoes_Limitadas
        End Get
        Set(value As Boolean)
            SetProperty(_Operacoes_Limitadas, value)
        End Set
    End Property

    Private _Liberado As Boolean
    Public Property Liberado As Boolean
        Get
            Return _Liberado
        End Get
        Set(value As Boolean)
            SetProperty(_Liberado, value)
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

    ''' <summary>The permissions (Funcionarios_Conf) of the employee as the employees register holds them.</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Permissoes As List(Of Funcionarios_Conf)

    Private _Nascimento As Date?
    ''' <summary>The employee's date of birth (the birthdays notice of the notices board reads it).</summary>
    Public Property Nascimento As Date?
        Get
            Return _Nascimento
        End Get
        Set(value As Date?)
            SetProperty(_Nascimento, value)
        End Set
    End Property

    Private _Comissao_Vendas_Padrao_Vista As Decimal
    ''' <summary>Commission 1 (as first seller) on the net products of a sale paid at once, in percent (the register's Comissão tab).</summary>
    Public Property Comissao_Vendas_Padrao_Vista As Decimal
        Get
            Return _Comissao_Vendas_Padrao_Vista
        End Get
        Set(value As Decimal)
            SetProperty(_Comissao_Vendas_Padrao_Vista, value)
        End Set
    End Property

    Private _Comissao_Vendas_Padrao_Prazo As Decimal
    ''' <summary>Commission 1 on the net products of a sale paid in instalments, in percent.</summary>
    Public Property Comissao_Vendas_Padrao_Prazo As Decimal
        Get
            Return _Comissao_Vendas_Padrao_Prazo
        End Get
        Set(value As Decimal)
            SetProperty(_Comissao_Vendas_Padrao_Prazo, value)
        End Set
    End Property

    Private _Comissao_Servicos_Padrao_Vista As Decimal
    ''' <summary>Commission 1 on the services of a sale, in percent.</summary>
    Public Property Comissao_Servicos_Padrao_Vista As Decimal
        Get
            Return _Comissao_Servicos_Padrao_Vista
        End Get
        Set(value As Decimal)
            SetProperty(_Comissao_Servicos_Padrao_Vista, value)
        End Set
    End Property

    Private _Comissao_Vendas_2_Vista As Decimal
    ''' <summary>Commission 2 (as second seller) on the net products of a sale paid at once, in percent.</summary>
    Public Property Comissao_Vendas_2_Vista As Decimal
        Get
            Return _Comissao_Vendas_2_Vista
        End Get
        Set(value As Decimal)
            SetProperty(_Comissao_Vendas_2_Vista, value)
        End Set
    End Property

    Private _Comissao_Servicos_2_Vista As Decimal
    ''' <summary>Commission 2 on the services of a sale, in percent.</summary>
    Public Property Comissao_Servicos_2_Vista As Decimal
        Get
            Return _Comissao_Servicos_2_Vista
        End Get
        Set(value As Decimal)
            SetProperty(_Comissao_Servicos_2_Vista, value)
        End Set
    End Property

    Private _Telefone As String
    ''' <summary>The employee's telephone (the register's Cadastrais tab).</summary>
    Public Property Telefone As String
        Get
            Return _Telefone
        End Get
        Set(value As String)
            SetProperty(_Telefone, value)
        End Set
    End Property

    Private _Email As String
    ''' <summary>The employee's e-mail address (the register's Cadastrais tab).</summary>
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            SetProperty(_Email, value)
        End Set
    End Property

    Private _Obs As String
    ''' <summary>Remarks on the employee (the register's Cadastrais tab).</summary>
    Public Property Obs As String
        Get
            Return _Obs
        End Get
        Set(value As String)
            SetProperty(_Obs, value)
        End Set
    End Property

    ''' <summary>
    ''' Whether the movement screens are scaled to the window for this employee: no column holds it (the employee
    ''' register's "Redimensionar" has no box), so it stays off.
    ''' </summary>
    Public ReadOnly Property Redimensionar_Telas_Shop9 As Boolean = False

    ' The personal data (the register's Pessoais tab).
    Private _Sexo As String
    Public Property Sexo As String
        Get
            Return _Sexo
        End Get
        Set(value As String)
            SetProperty(_Sexo, value)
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

    Private _Filhos As String
    Public Property Filhos As String
        Get
            Return _Filhos
        End Get
        Set(value As String)
            SetProperty(_Filhos, value)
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

    Private _Nome_Conjuge As String
    Public Property Nome_Conjuge As String
        Get
            Return _Nome_Conjuge
        End Get
        Set(value As String)
            SetProperty(_Nome_Conjuge, value)
        End Set
    End Property

    Private _Escolaridade As String
    Public Property Escolaridade As String
        Get
            Return _Escolaridade
        End Get
        Set(value As String)
            SetProperty(_Escolaridade, value)
        End Set
    End Property

    Private _Cor As String
    Public Property Cor As String
        Get
            Return _Cor
        End Get
        Set(value As String)
            SetProperty(_Cor, value)
        End Set
    End Property

    Private _Cabelos As String
    Public Property Cabelos As String
        Get
            Return _Cabelos
        End Get
        Set(value As String)
            SetProperty(_Cabelos, value)
        End Set
    End Property

    Private _Olhos As String
    Public Property Olhos As String
        Get
            Return _Olhos
        End Get
        Set(value As String)
            SetProperty(_Olhos, value)
        End Set
    End Property

    Private _Peso As Decimal
    Public Property Peso As Decimal
        Get
            Return _Peso
        End Get
        Set(value As Decimal)
            SetProperty(_Peso, value)
        End Set
    End Property

    Private _Altura As Decimal
    Public Property Altura As Decimal
        Get
            Return _Altura
        End Get
        Set(value As Decimal)
            SetProperty(_Altura, value)
        End Set
    End Property

End Class
