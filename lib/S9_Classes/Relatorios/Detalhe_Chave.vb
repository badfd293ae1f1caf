Imports System.ComponentModel
Imports S9_Ambiente
Imports S9_Utilitarios_Dados

''' <summary>
''' A filter field of a view model bound to a row of table T: Chave_Unica is the code typed or shown, Detalhe the
''' name shown beside it and Chave_Primaria the row's key (Ordem). Setting the code or the key looks the row up and
''' fills the others (through Detalhes_Sub_Tabela).
''' </summary>
Public Class Detalhe_Chave(Of T As Class)
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private ReadOnly _Detalhe As New Detalhes_Sub_Tabela(Of T, Object)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        AddHandler _Detalhe.PropertyChanged, Sub(Origem, e)
                                                 Select Case e.PropertyName
                                                     Case "Valor_Salvar" : Avisar(NameOf(Chave_Primaria))
                                                     Case "Valor_Chave" : Avisar(NameOf(Chave_Unica))
                                                     Case "Valor_Detalhe" : Avisar(NameOf(Detalhe))
                                                 End Select
                                             End Sub
    End Sub

    Private Sub Avisar(Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

    ''' <summary>The key (Ordem) of the row chosen (Nothing: none).</summary>
    Public Property Chave_Primaria As Object
        Get
            Return _Detalhe.Valor_Salvar
        End Get
        Set(value As Object)
            _Detalhe.Valor_Salvar = value
        End Set
    End Property

    ''' <summary>The code of the row chosen.</summary>
    Public Property Chave_Unica As Object
        Get
            Return _Detalhe.Valor_Chave
        End Get
        Set(value As Object)
            _Detalhe.Valor_Chave = value
        End Set
    End Property

    ''' <summary>The name of the row chosen.</summary>
    Public Property Detalhe As String
        Get
            Return Convert.ToString(_Detalhe.Valor_Detalhe)
        End Get
        Set(value As String)
            _Detalhe.Valor_Detalhe = value
        End Set
    End Property

    ''' <summary>The key of the row chosen as a number (0: none).</summary>
    Public ReadOnly Property Ordem As Integer
        Get
            Return Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(_Detalhe)
        End Get
    End Property

End Class
