Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The transfer data of a movement (table Movimento_Transferencias): number, description, the
''' branch it goes to, its situation (pending until effected) and the entry operation of the
''' receiving branch.
''' </summary>
Public Class Classe_Movimento_Transferencias
    Inherits S9Classe_Dados(Of Movimento_Transferencias)

    Private _Permite_Exibir_Data_Criacao As Boolean

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Whether the screen shows the creation date (only on its first tab).</summary>
    Public Property Permite_Exibir_Data_Criacao As Boolean
        Get
            Return _Permite_Exibir_Data_Criacao
        End Get
        Set(value As Boolean)
            SetProperty(_Permite_Exibir_Data_Criacao, value)
        End Set
    End Property

    ''' <summary>A new pending transfer from the current branch.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Situacao = Codigo(Enumerador.Situacao_Transferencia.Pendente)
        Linha.Tipo_Transferencia = Codigo(Enumerador.Tipo_Transferencia.Filial)
        Linha.Mostrar_Preco = True
    End Sub

    ''' <summary>Reads the transfer of the movement, a new one when it has none.</summary>
    Public Overloads Sub Pesquisar(Ordem_Movimento As Integer)
        If Not Acha1(Function(T) T.Ordem_Movimento = Ordem_Movimento, Nothing, True) Then
            Nova_Linha()
            Linha.Ordem_Movimento = Ordem_Movimento
        End If
    End Sub

    Public ReadOnly Property Pendente As Boolean
        Get
            Return Linha IsNot Nothing AndAlso Linha.Situacao = Codigo(Enumerador.Situacao_Transferencia.Pendente)
        End Get
    End Property

    Friend Shared Function Codigo(Valor As [Enum]) As String
        Return CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Valor))
    End Function

End Class
