Imports System.Windows
Imports JaltaRio_Classe_Dados

''' <summary>
''' Controller of the system and database information screen: the program's version (system panel), the server
''' and database of the connection (database panel); the screen's progress bars show while the information is
''' being read.
''' </summary>
Public Class Classe_Informacoes_Sistema_BD
    Inherits BindableBase

    Private _ExibirBarraProgresso As Visibility = Visibility.Collapsed
    Public Property ExibirBarraProgresso As Visibility
        Get
            Return _ExibirBarraProgresso
        End Get
        Set(value As Visibility)
            SetProperty(_ExibirBarraProgresso, value)
        End Set
    End Property

    ''' <summary>The version of the program started.</summary>
    Public ReadOnly Property Versao_Sistema As String
        Get
            Return S9_Ambiente.Ambiente.Sistema.Programa_Iniciado().Version.ToString()
        End Get
    End Property

    ''' <summary>The server of the connection.</summary>
    Public ReadOnly Property Servidor As String
        Get
            Return New System.Data.SqlClient.SqlConnectionStringBuilder(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9).DataSource
        End Get
    End Property

    ''' <summary>The database of the connection.</summary>
    Public ReadOnly Property Banco_Dados As String
        Get
            Return New System.Data.SqlClient.SqlConnectionStringBuilder(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9).InitialCatalog
        End Get
    End Property

End Class
