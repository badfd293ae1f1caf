Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The open sessions of the program (table Usuarios_Ativos) of one system: the list the active-users screens show,
''' and the disconnection of all of them.
''' </summary>
Public Class Classe_Usuarios_Ativos
    Inherits S9Classe_Dados(Of Usuarios_Ativos)

    ''' <summary>The system a session belongs to: the back office or the store program.</summary>
    Public Enum Tipos_Sistema
        Retaguarda
        Shop9
    End Enum

    Public Sub New(Tipo As Tipos_Sistema)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Tipo_Sistema = Tipo
    End Sub

    Public Property Tipo_Sistema As Tipos_Sistema

    ''' <summary>The sessions read by the last search.</summary>
    Public ReadOnly Property Lista_Usuarios_Ativos As IEnumerable(Of Usuarios_Ativos)
        Get
            Return If(TryCast(Lista, IEnumerable(Of Usuarios_Ativos)), Enumerable.Empty(Of Usuarios_Ativos)())
        End Get
    End Property

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Nome_Sistema = Tipo_Sistema.ToString()
        Return Contexto_Pesquisa.Set(Of Usuarios_Ativos)().Where(Function(U) U.Sistema = Nome_Sistema).OrderBy(Function(U) U.Usuario)
    End Function

    ''' <summary>Reads the sessions of the system whose employee or computer contains Texto; Acrescentar adds them to the list.</summary>
    Public Overloads Sub Pesquisar(Texto As String, Acrescentar As Boolean)
        Dim Consulta = DirectCast(Monta_Query_Pro(Contexto_Lista), IQueryable(Of Usuarios_Ativos))
        If Not String.IsNullOrWhiteSpace(Texto) Then
            Consulta = Consulta.Where(Function(U) U.Usuario.Contains(Texto) OrElse U.Micro.Contains(Texto))
        End If
        Executa_Pesquisa(Consulta, 1, False, False, Acrescentar)
    End Sub

    ''' <summary>
    ''' Whether every other session of the system was logged in on an earlier day (left open): then disconnecting
    ''' them all needs no password.
    ''' </summary>
    Public Function Verifica_Diferenca_Entre_Data() As Boolean
        Dim Limite = Date.Today
        Dim Nome_Sistema = Tipo_Sistema.ToString()
        Dim MAC = Ambiente.Computador_Atual.MAC_Address
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Not Contexto.Set(Of Usuarios_Ativos)().Any(Function(U) U.Sistema = Nome_Sistema AndAlso U.MAC <> MAC AndAlso U.Data_Login >= Limite)
        End Using
    End Function

    ''' <summary>Number of sessions of the system open on other computers.</summary>
    Public Function Qtde_Outros_Usuarios() As Integer
        Dim Nome_Sistema = Tipo_Sistema.ToString()
        Dim MAC = Ambiente.Computador_Atual.MAC_Address
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of Usuarios_Ativos)().Count(Function(U) U.Sistema = Nome_Sistema AndAlso U.MAC <> MAC)
        End Using
    End Function

    ''' <summary>Writes (or renews) this computer's session of the system for the logged-in employee.</summary>
    Public Sub Registrar_Sessao()
        Dim Nome_Sistema = Tipo_Sistema.ToString()
        Dim MAC = Ambiente.Computador_Atual.MAC_Address
        If Not Acha1(Function(U) U.Sistema = Nome_Sistema AndAlso U.MAC = MAC) Then
            Nova_Linha()
            Linha.Sistema = Nome_Sistema
            Linha.MAC = MAC
        End If
        Linha.Micro = Environment.MachineName
        Linha.Usuario = CStr(Ambiente.Usuario_Atual.Instancia.Apelido)
        Linha.Data_Login = Date.Now
        Gravar_Linha()
    End Sub

    ''' <summary>
    ''' Whether the counter-password typed frees the sessions still open today: it is given for the installation's serial
    ''' number and confirmed by the licence server.
    ''' </summary>
    Public Shared Function Contra_Senha_Confere(Contra_Senha As String) As Boolean
        If String.IsNullOrWhiteSpace(Contra_Senha) Then Return False
        Dim Geral As New Classe_Geral
        Geral.Acha_Ordem1()
        Return Servidor_Licencas.Confirmar(Geral.Linha.Numero_Serie_Completo, Geral.Linha.Cod_Empresa, Contra_Senha.Trim())
    End Function

    ''' <summary>Removes every session of the system (Manter_Este_Computador: except this computer's).</summary>
    Public Sub Desconectar_Usuarios_Ativos(Manter_Este_Computador As Boolean)
        Dim Comando = "DELETE FROM Usuarios_Ativos WHERE Sistema = {0}"
        If Manter_Este_Computador Then
            Contexto_Lista.Database.ExecuteSqlCommand(Comando & " AND MAC <> {1}", Tipo_Sistema.ToString(), Ambiente.Computador_Atual.MAC_Address)
        Else
            Contexto_Lista.Database.ExecuteSqlCommand(Comando, Tipo_Sistema.ToString())
        End If
    End Sub

End Class
