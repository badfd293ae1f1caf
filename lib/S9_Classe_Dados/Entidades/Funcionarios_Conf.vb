Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Conf.
''' </summary>
Public Class Funcionarios_Conf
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

    Private _Cabecalho As String
    Public Property Cabecalho As String
        Get
            Return _Cabecalho
        End Get
        Set(value As String)
            SetProperty(_Cabecalho, value)
        End Set
    End Property

    Private _Corporate As Boolean
    ''' <summary>The permission belongs to the Corporate edition (changed only while it is enabled).</summary>
    Public Property Corporate As Boolean
        Get
            Return _Corporate
        End Get
        Set(value As Boolean)
            SetProperty(_Corporate, value)
        End Set
    End Property

    Private _Corporate_Plus As Boolean
    ''' <summary>The permission belongs to the Corporate Plus edition.</summary>
    Public Property Corporate_Plus As Boolean
        Get
            Return _Corporate_Plus
        End Get
        Set(value As Boolean)
            SetProperty(_Corporate_Plus, value)
        End Set
    End Property

    Private _ID As String
    Public Property ID As String
        Get
            Return _ID
        End Get
        Set(value As String)
            SetProperty(_ID, value)
        End Set
    End Property

    Private _Pasta As Boolean
    Public Property Pasta As Boolean
        Get
            Return _Pasta
        End Get
        Set(value As Boolean)
            SetProperty(_Pasta, value)
        End Set
    End Property

    Private _Tela As String
    Public Property Tela As String
        Get
            Return _Tela
        End Get
        Set(value As String)
            SetProperty(_Tela, value)
        End Set
    End Property

    Private _Template As String
    Public Property Template As String
        Get
            Return _Template
        End Get
        Set(value As String)
            SetProperty(_Template, value)
        End Set
    End Property

    Private _Valor_Boolean As Boolean
    Public Property Valor_Boolean As Boolean
        Get
            Return _Valor_Boolean
        End Get
        Set(value As Boolean)
            SetProperty(_Valor_Boolean, value)
        End Set
    End Property

    ''' <summary>The employee the permission belongs to.</summary>
    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    ''' <summary>The text value of a permission that holds one.</summary>
    Private _Valor As String
    Public Property Valor As String
        Get
            Return _Valor
        End Get
        Set(value As String)
            SetProperty(_Valor, value)
        End Set
    End Property

    ''' <summary>The money value of a permission that holds one (a limit).</summary>
    Private _Valor_Money As Decimal
    Public Property Valor_Money As Decimal
        Get
            Return _Valor_Money
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Money, value)
        End Set
    End Property

    ''' <summary>What the next write does with a copy of the permission (Inclusao: it is added for its employee).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Acao As Acao_Crud

    ''' <summary>The employee the permission was read with (a copy has none).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Funcionario As Object

    ''' <summary>The code of that employee (a copy has none).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Codigo_Funcionario As Object

    ''' <summary>The permission it was copied from (cleared when the copy goes to another employee).</summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Permissao_Pai As Object

    ''' <summary>A new permission with the same screen, folder, ID and values, tied to no employee yet.</summary>
    Public Function Conversao_Classe() As Funcionarios_Conf
        Return New Funcionarios_Conf With {.Tela = Tela, .Pasta = Pasta, .ID = ID, .Cabecalho = Cabecalho, .Template = Template,
                                           .Corporate = Corporate, .Corporate_Plus = Corporate_Plus, .Valor_Boolean = Valor_Boolean,
                                           .Valor = Valor, .Valor_Money = Valor_Money, .Ordem_Funcionario = Ordem_Funcionario,
                                           .Funcionario = Funcionario, .Codigo_Funcionario = Codigo_Funcionario, .Permissao_Pai = Me}
    End Function

End Class
