' User control bound to a controller fetched lazily through its parent screen's own parent, so
' Configurar must run before Controlador is read. Configurar stores the parent and assigns the
' DataContext, which triggers the fetch. F1 opens help for the screen given by Tela_Enum, and
' Grava_Log writes log entries tagged with that same screen value.
Imports System.Windows.Threading
Imports System.Windows.Input
Imports S9_Ambiente
Imports system.ComponentModel
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Funcionarios_Aniversariantes
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Avisos_Cadastros_Funcionarios_Aniversariantes

    ''' <summary>
    ''' Exposes the parent set by Configurar. It stays Nothing until that call.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As UC_Telas_Outros
        Get
            Return _Tela_Pai
        End Get
    End Property

    Private WithEvents _Controlador As Classe_Aviso_Funcionarios_Aniversariantes
    Private _Tela_Pai As UC_Telas_Outros
    Private _Espera_Circular As New Espera_Circular
    Public ReadOnly Property Controlador As Classe_Aviso_Funcionarios_Aniversariantes
        Get
            ' Caches the controller on first read. If Configurar has not run yet, Tela_Pai is
            ' Nothing and this throws.
            If Me._Controlador Is Nothing Then Me._Controlador = Me.Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Funcionarios_Aniversariantes
            Return Me._Controlador
        End Get
    End Property
    Private _Quantidade_Registros_Originais As Long = 0
    Private _Inicializado As Boolean = False

    Public Sub Configurar(ByVal Tela_Pai As UC_Telas_Outros)

        Me._Tela_Pai = Tela_Pai
        ' This assignment reads Controlador, so the parent must already be stored.
        Me.DataContext = Controlador

    End Sub

    Private Sub UC_Aniversariantes_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Only F1 stays handled, because Case Else releases every other key.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)


            Case Else
                e.Handled = False

        End Select
    End Sub
    Private Sub Tela_Grade_Avisos(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' The Static flag survives repeated Loaded events, so the body after it runs only once per
        ' instance.
        Static _Foi_Carregado_pelo_Loaded As Boolean = False
        If _Foi_Carregado_pelo_Loaded = True Then Exit Sub
        _Foi_Carregado_pelo_Loaded = True

    End Sub
    Public Async Sub Atualizar_Grid(ByVal Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)

    End Sub
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log, _
                         Optional ByVal Buscados As String = "")

        ' Logged at Normal level under the Desktop module, with the current branch's Ordem.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Desktop, Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, , , Buscados, Ambiente.Filial_Atual.Instancia.Ordem)

    End Sub

End Class
