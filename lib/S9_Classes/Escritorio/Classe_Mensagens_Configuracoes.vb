Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The user's settings of the messages (rows of Funcionarios_Conf of the screen "Mensagens"): how
''' many messages a page lists; and his photos, shown beside his messages.
''' </summary>
Public Class Classe_Mensagens_Configuracoes
    Inherits S9Classe_Dados(Of Funcionarios_Conf)

    Private Const Tela_Mensagens As String = "Mensagens"
    Private _Lida As Boolean

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Controlador_Fotos As New Classe_Funcionarios_Fotos

    Private Shared Function Ordem_Usuario() As Integer
        Dim Usuario = Ambiente.Usuario_Atual.Instancia
        Return If(Usuario Is Nothing, 0, CInt(Usuario.Ordem))
    End Function

    ''' <summary>Reads the user's message settings (once; Gravar_Lista writes the ones changed or added).</summary>
    Public Sub Pesquisar_Configuracoes()
        Dim Ordem = Ordem_Usuario()
        Executa_Pesquisa(Contexto_Lista.Set(Of Funcionarios_Conf)().Where(Function(F) F.Ordem_Funcionario = Ordem AndAlso F.Tela = Tela_Mensagens).OrderBy(Function(F) F.Ordem), 1, Sem_Evento:=True)
        _Lida = True
    End Sub

    ''' <summary>The setting ID of the user; Criar adds it (written by Gravar_Lista) when he has none.</summary>
    Public Function Configuracao(ID As String, Criar As Boolean) As Funcionarios_Conf
        If Not _Lida Then Pesquisar_Configuracoes()
        Dim Linha_Conf = Lista.Cast(Of Funcionarios_Conf)().FirstOrDefault(Function(F) F.ID = ID)
        If Linha_Conf Is Nothing AndAlso Criar Then
            Linha_Conf = New Funcionarios_Conf With {.ID = ID, .Tela = Tela_Mensagens, .Ordem_Funcionario = Ordem_Usuario()}
            Contexto_Lista.Set(Of Funcionarios_Conf)().Add(Linha_Conf)
            Lista.Add(Linha_Conf)
        End If
        Return Linha_Conf
    End Function

    ''' <summary>How many messages a page lists (0: all).</summary>
    Public Property Quantidade_Mensagens As Integer
        Get
            Dim Linha_Conf = Configuracao("QUANTIDADE_MENSAGENS", False)
            Return If(Linha_Conf Is Nothing, 0, CInt(Val(If(Linha_Conf.Valor, "0"))))
        End Get
        Set(value As Integer)
            Configuracao("QUANTIDADE_MENSAGENS", True).Valor = value.ToString()
            Envia_Propriedade_Alterada("Quantidade_Mensagens")
        End Set
    End Property

End Class
