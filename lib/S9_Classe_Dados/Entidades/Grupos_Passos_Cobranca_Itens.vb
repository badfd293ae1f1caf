Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Grupos_Passos_Cobranca_Itens: one collection step of a group (Ordem_Grupo), in order (Sequencia): its kind (Tipo_Passo, the code of Enumerador.Financeiro.Passos_Cobranca), the days overdue it is taken after, whether it may not be skipped, and what the kind needs (the letter's text and margins, the e-mail layout, the protest office).
''' </summary>
Public Class Grupos_Passos_Cobranca_Itens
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

    Private _Ordem_Grupo As Integer
    Public Property Ordem_Grupo As Integer
        Get
            Return _Ordem_Grupo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo, value)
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

    Private _Tipo_Passo As String
    Public Property Tipo_Passo As String
        Get
            Return _Tipo_Passo
        End Get
        Set(value As String)
            SetProperty(_Tipo_Passo, value)
        End Set
    End Property

    Private _Dias_Atraso As Integer
    Public Property Dias_Atraso As Integer
        Get
            Return _Dias_Atraso
        End Get
        Set(value As Integer)
            SetProperty(_Dias_Atraso, value)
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

    Private _Obrigatorio As Boolean
    Public Property Obrigatorio As Boolean
        Get
            Return _Obrigatorio
        End Get
        Set(value As Boolean)
            SetProperty(_Obrigatorio, value)
        End Set
    End Property

    Private _Titulo As String
    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            SetProperty(_Titulo, value)
        End Set
    End Property

    Private _Mensagem_Carta As String
    Public Property Mensagem_Carta As String
        Get
            Return _Mensagem_Carta
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Carta, value)
        End Set
    End Property

    Private _Margem_Superior As Decimal
    Public Property Margem_Superior As Decimal
        Get
            Return _Margem_Superior
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Superior, value)
        End Set
    End Property

    Private _Margem_Inferior As Decimal
    Public Property Margem_Inferior As Decimal
        Get
            Return _Margem_Inferior
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Inferior, value)
        End Set
    End Property

    Private _Ordem_Layout_Email As Integer
    Public Property Ordem_Layout_Email As Integer
        Get
            Return _Ordem_Layout_Email
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Layout_Email, value)
        End Set
    End Property

    Private _Ordem_Protesto As Integer
    Public Property Ordem_Protesto As Integer
        Get
            Return _Ordem_Protesto
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Protesto, value)
        End Set
    End Property

End Class
