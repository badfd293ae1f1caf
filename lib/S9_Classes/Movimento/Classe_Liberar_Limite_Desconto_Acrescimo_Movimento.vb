Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The limits of the discount (or surcharge) the screen lets be given, for products, services and
''' the whole movement, and their release by another employee: he is chosen, gives his password,
''' and his own limits (the employee register's maximum discounts) become the new ones
''' (Concluiu_Liberacao_Limite_Desconto).
''' </summary>
Public Class Classe_Liberar_Limite_Desconto_Acrescimo_Movimento
    Inherits BindableBase

    Private ReadOnly _Liberar As New Classe_Liberar_Movimento
    Private _Valor_Desconto_Liberado_Prod As Decimal
    Private _Valor_Desconto_Liberado_Serv As Decimal
    Private _Valor_Desconto_Liberado_Geral As Decimal
    Private _Novo_Valor_Desconto_Liberado_Prod As Decimal
    Private _Novo_Valor_Desconto_Liberado_Serv As Decimal

    ''' <summary>Raised when an employee released his limits: the new ones for products and services.</summary>
    Public Event Concluiu_Liberacao_Limite_Desconto(Novo_Desconto_Produto As Decimal, Novo_Desconto_Servico As Decimal)

    ''' <summary>The employee who releases.</summary>
    Public ReadOnly Property Detalhe_Funcionario As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            Return _Liberar.Detalhe_Funcionario
        End Get
    End Property

    ''' <summary>The password typed by the employee who releases.</summary>
    Public Property Senha_Funcionario As String = ""

    Public Property Valor_Desconto_Liberado_Prod As Decimal
        Get
            Return _Valor_Desconto_Liberado_Prod
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Desconto_Liberado_Prod, value)
        End Set
    End Property

    Public Property Valor_Desconto_Liberado_Serv As Decimal
        Get
            Return _Valor_Desconto_Liberado_Serv
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Desconto_Liberado_Serv, value)
        End Set
    End Property

    Public Property Valor_Desconto_Liberado_Geral As Decimal
        Get
            Return _Valor_Desconto_Liberado_Geral
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Desconto_Liberado_Geral, value)
        End Set
    End Property

    ''' <summary>The discount typed to be released for products (0: the products' limit stays as it is).</summary>
    Public Property Valor_Desconto_Prod As Decimal

    ''' <summary>The discount typed to be released for services (0: the services' limit stays as it is).</summary>
    Public Property Valor_Desconto_Serv As Decimal

    ''' <summary>The products' limit of the employee who released (after Validar_Liberacao_Desconto).</summary>
    Public ReadOnly Property Novo_Valor_Desconto_Liberado_Prod As Decimal
        Get
            Return _Novo_Valor_Desconto_Liberado_Prod
        End Get
    End Property

    ''' <summary>The services' limit of the employee who released (after Validar_Liberacao_Desconto).</summary>
    Public ReadOnly Property Novo_Valor_Desconto_Liberado_Serv As Decimal
        Get
            Return _Novo_Valor_Desconto_Liberado_Serv
        End Get
    End Property

    ''' <summary>
    ''' Checks the employee and his password (Classe_Liberar_Movimento.Validar) and gives the discounts typed as the
    ''' new limits (a kind left at 0 keeps its limit). Campo_Incorreto ("Desconto Produto", "Desconto Serviço") for a
    ''' discount above the employee's own maximum.
    ''' </summary>
    Public Sub Validar_Liberacao_Desconto()
        _Liberar.Senha_Funcionario = Senha_Funcionario
        _Liberar.Validar()
        With _Liberar.Controlador_Funcionario.Linha
            If Valor_Desconto_Prod > .Desconto_Maximo Then Throw New Campo_Incorreto("Desconto Produto", "O funcionário pode liberar até " & .Desconto_Maximo & "% para produtos.")
            If Valor_Desconto_Serv > .Desconto_Maximo_Serv Then Throw New Campo_Incorreto("Desconto Serviço", "O funcionário pode liberar até " & .Desconto_Maximo_Serv & "% para serviços.")
        End With
        _Novo_Valor_Desconto_Liberado_Prod = If(Valor_Desconto_Prod = 0, Valor_Desconto_Liberado_Prod, Valor_Desconto_Prod)
        _Novo_Valor_Desconto_Liberado_Serv = If(Valor_Desconto_Serv = 0, Valor_Desconto_Liberado_Serv, Valor_Desconto_Serv)
        Envia_Propriedade_Alterada("Novo_Valor_Desconto_Liberado_Prod")
        Envia_Propriedade_Alterada("Novo_Valor_Desconto_Liberado_Serv")
        RaiseEvent Concluiu_Liberacao_Limite_Desconto(_Novo_Valor_Desconto_Liberado_Prod, _Novo_Valor_Desconto_Liberado_Serv)
    End Sub

    ''' <summary>Forgets the employee and password chosen; the limits stay as they are.</summary>
    Public Sub Cancelar_Liberacao_Desconto()
        With Detalhe_Funcionario
            .Desabilita_Buscas = True
            .Valor_Chave = ""
            .Valor_Detalhe = ""
            .Valor_Salvar = Nothing
            .Desabilita_Buscas = False
        End With
        Senha_Funcionario = ""
    End Sub

End Class
