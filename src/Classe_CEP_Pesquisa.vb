' Holds five address text fields and notifies bound views of each change through
' INotifyPropertyChanged. Every setter stores the value before raising PropertyChanged, so a view
' that re-reads the property gets the new value, and Limpa_Propriedades clears through those
' setters so clearing notifies too.
Imports System.ComponentModel

Public Class Classe_CEP_Pesquisa

    Implements INotifyPropertyChanged

    '************************************************************************************************************************
    '* CAMPOS EM EDIÇÃO
    '************************************************************************************************************************

#Region "PROPRIEDADES"

    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(ByVal value As String)
            _Cidade = value
            ' The name passed must match the property name exactly or bound views won't refresh;
            ' the event is raised even when the value is unchanged.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Cidade"))
        End Set
    End Property

    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(ByVal value As String)
            _Estado = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Estado"))
        End Set
    End Property

    Public Property Logradouro As String
        Get
            Return _Logradouro
        End Get
        Set(ByVal value As String)
            _Logradouro = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Logradouro"))
        End Set
    End Property

    Public Property CEP As String
        Get
            Return _CEP
        End Get
        Set(ByVal value As String)
            _CEP = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("CEP"))
        End Set
    End Property

    Public Property Bairro As String
        Get
            Return _Bairro
        End Get
        Set(ByVal value As String)
            _Bairro = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Bairro"))
        End Set
    End Property

#End Region

#Region "VARIÁVEIS"

    ''' <summary>
    ''' Fields start empty rather than Nothing, so a fresh instance reads like a cleared one.
    ''' </summary>
    Private _Cidade As String = ""
    Private _Estado As String = ""
    Private _Logradouro As String = ""
    Private _CEP As String = ""
    Private _Bairro As String = ""

    ''' <summary>
    ''' With no subscriber, RaiseEvent does nothing, so setters work without a view attached.
    ''' </summary>
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

    ''' <summary>
    ''' Setting through the properties rather than the fields makes each of the five raise its own
    ''' PropertyChanged.
    ''' </summary>
    Public Sub Limpa_Propriedades()
        Me.Cidade = ""
        Me.Estado = ""
        Me.Logradouro = ""
        Me.CEP = ""
        Me.Bairro = ""
    End Sub

End Class
