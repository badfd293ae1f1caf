Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Layout_Configuravel
Imports S9_Classe_Dados

''' <summary>
''' The kinds of document ticked in the search of the configurable print layouts (none ticked: every layout). Each
''' kind stands for the layout kinds (Layout_Impressao.Tipo_Layout) that print it; a boleto and a mailing label have no
''' layout kind of their own and narrow nothing.
''' </summary>
Public Class Classe_Layout_Impressao_Filtro
    Inherits BindableBase

    Private _Tipo_Nota As Boolean
    Public Property Tipo_Nota As Boolean
        Get
            Return _Tipo_Nota
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Nota, value)
        End Set
    End Property

    Private _Tipo_Ticket As Boolean
    Public Property Tipo_Ticket As Boolean
        Get
            Return _Tipo_Ticket
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Ticket, value)
        End Set
    End Property

    Private _Tipo_Ticket_Os As Boolean
    Public Property Tipo_Ticket_Os As Boolean
        Get
            Return _Tipo_Ticket_Os
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Ticket_Os, value)
        End Set
    End Property

    Private _Tipo_Recibo As Boolean
    Public Property Tipo_Recibo As Boolean
        Get
            Return _Tipo_Recibo
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Recibo, value)
        End Set
    End Property

    Private _Tipo_Boleto As Boolean
    Public Property Tipo_Boleto As Boolean
        Get
            Return _Tipo_Boleto
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Boleto, value)
        End Set
    End Property

    Private _Tipo_Carne As Boolean
    Public Property Tipo_Carne As Boolean
        Get
            Return _Tipo_Carne
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Carne, value)
        End Set
    End Property

    Private _Tipo_Etiqueta_Produtos As Boolean
    Public Property Tipo_Etiqueta_Produtos As Boolean
        Get
            Return _Tipo_Etiqueta_Produtos
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Etiqueta_Produtos, value)
        End Set
    End Property

    Private _Tipo_Etiqueta_Mala_Direta As Boolean
    Public Property Tipo_Etiqueta_Mala_Direta As Boolean
        Get
            Return _Tipo_Etiqueta_Mala_Direta
        End Get
        Set(value As Boolean)
            SetProperty(_Tipo_Etiqueta_Mala_Direta, value)
        End Set
    End Property

    ''' <summary>Whether any kind is ticked.</summary>
    Public ReadOnly Property Algum_Marcado As Boolean
        Get
            Return Tipo_Nota OrElse Tipo_Ticket OrElse Tipo_Ticket_Os OrElse Tipo_Recibo OrElse Tipo_Boleto OrElse Tipo_Carne OrElse Tipo_Etiqueta_Produtos OrElse Tipo_Etiqueta_Mala_Direta
        End Get
    End Property

    ''' <summary>The codes (Tipo_Layout) of the layout kinds of the kinds ticked.</summary>
    Public Function Tipos_Layout_Marcados() As List(Of String)
        Dim Tipos As New List(Of Enum_Tipos_Layout)
        If Tipo_Nota Then Tipos.Add(Enum_Tipos_Layout.Layout)
        If Tipo_Ticket OrElse Tipo_Ticket_Os Then Tipos.AddRange({Enum_Tipos_Layout.Ticket_Matricial, Enum_Tipos_Layout.Ticket_Nao_Fiscal})
        If Tipo_Recibo Then Tipos.AddRange({Enum_Tipos_Layout.Recibo, Enum_Tipos_Layout.Recibo_PIMACO})
        If Tipo_Carne Then Tipos.Add(Enum_Tipos_Layout.Carne_PIMACO)
        If Tipo_Etiqueta_Produtos Then Tipos.AddRange({Enum_Tipos_Layout.Etiquetas, Enum_Tipos_Layout.Etiqueta_Pre_Cadastrada})
        If Tipo_Etiqueta_Mala_Direta Then Tipos.Add(Enum_Tipos_Layout.Transportadora_Em_Massa)
        Return Tipos.Distinct().Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToList()
    End Function

    ''' <summary>Narrows the layouts of the query to the kinds ticked (all of them when none is).</summary>
    Public Function Aplicar(Consulta As IQueryable(Of Layout_Impressao)) As IQueryable(Of Layout_Impressao)
        If Not Algum_Marcado Then Return Consulta
        Dim Tipos = Tipos_Layout_Marcados()
        Return Consulta.Where(Function(L) Tipos.Contains(L.Tipo_Layout))
    End Function

End Class
