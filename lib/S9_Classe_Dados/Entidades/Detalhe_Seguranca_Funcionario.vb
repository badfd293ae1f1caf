Imports JaltaRio_Classe_Dados

''' <summary>
''' An employee who may see an office record (a note, a to-do, an agenda contact, an appointment, a document): the
''' record is Ordem_Pai, Dono marks who created it. Apelido and Cargo are the employee's at the time of adding, for
''' the list. Each kind of record keeps these rows in its own table (View_Anotacoes_Funcionarios ...), derived from this.
''' </summary>
Public Class Detalhe_Seguranca_Funcionario
    Inherits BindableBase
    Implements ITipoDetalhe_Funcionario

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Ordem_Pai As Integer
    Public Property Ordem_Pai As Integer Implements ITipoDetalhe_Funcionario.Ordem_Pai
        Get
            Return _Ordem_Pai
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pai, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer Implements ITipoDetalhe_Funcionario.Ordem_Funcionario
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Dono As Boolean
    Public Property Dono As Boolean Implements ITipoDetalhe_Funcionario.Dono
        Get
            Return _Dono
        End Get
        Set(value As Boolean)
            SetProperty(_Dono, value)
        End Set
    End Property

    Private _Apelido As String
    Public Property Apelido As String Implements ITipoDetalhe_Funcionario.Apelido
        Get
            Return _Apelido
        End Get
        Set(value As String)
            SetProperty(_Apelido, value)
        End Set
    End Property

    Private _Cargo As String
    Public Property Cargo As String Implements ITipoDetalhe_Funcionario.Cargo
        Get
            Return _Cargo
        End Get
        Set(value As String)
            SetProperty(_Cargo, value)
        End Set
    End Property

    Private _Foto As String
    Public Property Foto As String Implements ITipoDetalhe_Funcionario.Foto
        Get
            Return _Foto
        End Get
        Set(value As String)
            SetProperty(_Foto, value)
        End Set
    End Property

    Private _Data_Alteracao As Date
    Public Property Data_Alteracao As Date Implements ITipoDetalhe_Funcionario.Data_Alteracao
        Get
            Return _Data_Alteracao
        End Get
        Set(value As Date)
            SetProperty(_Data_Alteracao, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Alteracao As Integer
    Public Property Ordem_Funcionario_Alteracao As Integer Implements ITipoDetalhe_Funcionario.Ordem_Funcionario_Alteracao
        Get
            Return _Ordem_Funcionario_Alteracao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Alteracao, value)
        End Set
    End Property

    ''' <summary>The optional right the panel may offer per employee (for the appointments: may change them).</summary>
    Private _Opcional As Boolean
    Public Property Opcional As Boolean
        Get
            Return _Opcional
        End Get
        Set(value As Boolean)
            SetProperty(_Opcional, value)
        End Set
    End Property

End Class
