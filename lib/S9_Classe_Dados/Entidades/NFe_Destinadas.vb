Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table NFe_Destinadas: a note addressed to the branch as the older received NF-e screen queries it (its
''' series, number, issue, key, issuer and state, authorisation and status) with the XML of its last query to the SEFAZ.
''' </summary>
Public Class NFe_Destinadas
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

    Public Property Serie As String
    Public Property N_NFe As String
    Public Property Data_Mov As Date?
    Public Property Chave_de_Acesso As String
    Public Property CPF_CNPJ As String
    Public Property Razao_Social As String
    Public Property Estado As String
    Public Property Data_de_Autorizacao As Date?
    Public Property Status As String
    Public Property Xml_Envio As String
    Public Property Xml_Retorno As String

End Class
