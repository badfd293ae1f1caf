Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports S9_Ambiente
Imports S9_Classe_Dados

Namespace Seguranca
    ''' <summary>
    ''' The security entries of the employees (table Segurancas): each entry names an item of Segurancas_Existentes (a
    ''' screen) and the rights the employee has on it. As a data class it holds one employee's entries for the employee
    ''' screen; Consultar_Seguranca answers whether the current user may do something on a screen.
    ''' </summary>
    Public Class Classe_Segurancas
        Inherits S9Classe_Dados(Of Segurancas)

        ''' <summary>What is being done on the screen. The names the screens use are synonyms of four actions:
        ''' 0 open/use, 1 include, 2 change, 3 delete.</summary>
        Public Enum Tipo_Funcao
            Acessar = 0
            Visualizar = 0
            Pesquisar = 0
            Botao = 0
            Confirmar = 0
            Atualizar = 0
            Manipulacao = 0
            Funcao_1 = 0
            Funcao_2 = 0
            Funcao_Permitido = 0
            PASTA_E_BOTAO_1 = 0
            Incluir = 1
            Inserir = 1
            Inclusao = 1
            Inclui = 1
            Insercao = 1
            Inserir_Registro = 1
            Cadastrar = 1
            Cadastro_Add = 1
            Gravar = 1
            Gravação = 1
            Gravacao_Insercao = 1
            Grava_Inclusao = 1
            Salvar = 1
            Lancar = 1
            Alterar = 2
            Altera = 2
            Alteracao = 2
            Alterar_Registro = 2
            Editar = 2
            Edicao = 2
            Cadastro_Alterar = 2
            Gravacao_Edicao = 2
            Grava_Alteracao = 2
            Excluir = 3
            Exclui = 3
            Exclusao = 3
            Exclusão = 3
            Apagar = 3
            Apagar_Registro = 3
            Deletar = 3
            DELETE = 3
            A = 3
        End Enum

        Public Sub New()
            MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        End Sub

        Public Sub New(DbEntity As S9DbContext)
            MyBase.New(DbEntity)
        End Sub

        ''' <summary>The entries in the order they were saved (new ones last), for the grid.</summary>
        Public ReadOnly Property Lista_Ordenada As IList
            Get
                If Lista Is Nothing Then Return New List(Of Segurancas)
                Return Lista.Cast(Of Segurancas)().OrderBy(Function(S) If(S.Ordem = 0, Integer.MaxValue, S.Ordem)).ToList()
            End Get
        End Property

#Region "Consulta"

        ''' <summary>
        ''' Whether the employee may do the function on the screen (Tela: the screen's security name). When not, and
        ''' Exibir_Mensagem, the refusal (Mensagem, or a standard text) is shown in a dialog over the screen that holds
        ''' Componente, and the focus goes back to Componente. Usuario_Alternativo: the check is for another user than the
        ''' one logged in (the screens pass that user's number), so the refusal names no one.
        ''' </summary>
        Public Shared Function Consultar_Seguranca(Funcionario As Integer, Tela As String,
                                                   Optional Funcao As Tipo_Funcao = Tipo_Funcao.Acessar,
                                                   Optional Componente As Object = Nothing,
                                                   Optional Mensagem As String = "",
                                                   Optional Exibir_Mensagem As Boolean = True,
                                                   Optional Usuario_Alternativo As Boolean = False) As Boolean
            If Direitos_Seguranca.Permite(Ler_Direitos(Funcionario, Tela), Funcao) Then Return True
            If Exibir_Mensagem Then
                Dim Texto As String = Mensagem
                If String.IsNullOrWhiteSpace(Texto) Then Texto = Texto_Recusa(Tela, Funcao, If(Usuario_Alternativo, "", Apelido_Usuario()))
                Avisar(Texto, TryCast(Componente, DependencyObject))
            End If
            Return False
        End Function

        ''' <summary>The rights of the employee on the screen; Nothing when the screen has no entry for the employee.</summary>
        Public Shared Function Ler_Direitos(Funcionario As Integer, Tela As String) As Direitos_Seguranca
            Dim Item As Item_Seguranca = Segurancas_Existentes.Instancia.Localizar(Tela)
            If Item Is Nothing Then Return Nothing
            Using Contexto As S9DbContext = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
                Dim Entrada As Segurancas = Contexto.Set(Of Segurancas)().FirstOrDefault(
                    Function(S) S.Funcionario = Funcionario AndAlso S.Codigo = Item.Codigo AndAlso S.Opcao = Item.Opcao AndAlso (S.Opcao OrElse S.Grupo = Item.Grupo))
                If Entrada Is Nothing Then Return Nothing
                Return New Direitos_Seguranca With {.Gravar = Entrada.Gravar, .Alterar = Entrada.Alterar, .Apagar = Entrada.Apagar}
            End Using
        End Function

        ''' <summary>Whether the typed password is the stored one (stored protected by Criptografa_Texto2, as the password screens store them).</summary>
        Public Shared Function Senha_Confere(Guardada As String, Informada As String) As Boolean
            If String.IsNullOrEmpty(Guardada) Then Return False
            Try
                Return JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Descriptografa_Texto2(Guardada) = Informada
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is CryptographicException OrElse TypeOf ex Is ArgumentException
                Return False
            End Try
        End Function

        ''' <summary>Whether the password is the master password: that of an active superuser.</summary>
        Public Shared Function Senha_Master_Confere(Senha As String) As Boolean
            If String.IsNullOrEmpty(Senha) Then Return False
            Using Contexto As S9DbContext = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
                Dim Guardadas = Contexto.Set(Of Funcionarios)().Where(Function(F) F.Superusuario AndAlso Not F.Inativo).Select(Function(F) F.Senha).ToList()
                Return Guardadas.Any(Function(G) Senha_Confere(G, Senha))
            End Using
        End Function

        ''' <summary>The standard refusal: "O funcionário 'X' não tem permissão para alterar em Cli For."</summary>
        Public Shared Function Texto_Recusa(Tela As String, Funcao As Tipo_Funcao, Apelido As String) As String
            Dim Acao As String
            Select Case Direitos_Seguranca.Acao_Da_Funcao(Funcao)
                Case Tipo_Funcao.Incluir : Acao = "incluir"
                Case Tipo_Funcao.Alterar : Acao = "alterar"
                Case Tipo_Funcao.Excluir : Acao = "apagar"
                Case Else : Acao = "acessar"
            End Select
            Dim Quem As String = If(String.IsNullOrEmpty(Apelido), "O funcionário", "O funcionário '" & Apelido & "'")
            Return Quem & " não tem permissão para " & Acao & " em " & If(Tela, "").Replace("_", " ") & "."
        End Function

        Private Shared Function Apelido_Usuario() As String
            Dim Usuario As Funcionarios = TryCast(Ambiente.Usuario_Atual.Instancia, Funcionarios)
            Return If(Usuario Is Nothing, "", Usuario.Apelido)
        End Function

        ''' <summary>Shows the refusal over the screen holding the component (its Tela_Raiz/Tela_Em_Si), or in a window.</summary>
        Private Shared Sub Avisar(Texto As String, Componente As DependencyObject)
            Dim Raiz As FrameworkElement = Nothing, Em_Si As FrameworkElement = Nothing
            Dim Atual As DependencyObject = Componente
            While Atual IsNot Nothing AndAlso Raiz Is Nothing
                Dim FE As FrameworkElement = TryCast(Atual, FrameworkElement)
                If FE IsNot Nothing Then
                    Raiz = TryCast(FE.FindName("Tela_Raiz"), FrameworkElement)
                    Em_Si = TryCast(FE.FindName("Tela_Em_Si"), FrameworkElement)
                End If
                Atual = If(TypeOf Atual Is Visual, VisualTreeHelper.GetParent(Atual), LogicalTreeHelper.GetParent(Atual))
            End While
            If Raiz IsNot Nothing Then
                Dialogo.Exibir(Raiz, Em_Si, "Atenção", Texto, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=Componente)
            Else
                Dialogo_Modal.Mostrar("Atenção", Texto, Componente)
            End If
        End Sub

#End Region

    End Class
End Namespace
