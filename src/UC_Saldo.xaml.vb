' Shows the cash balance notice, bound to a report controller fetched from the parent's parent.
' Configurar stores the parent and sets the DataContext, which triggers the controller lookup, so
' it must precede Atualizar_Grid. Refreshing is delegated to the controller. When the list is
' re-sorted, the cell template of the "Caixa" column follows the chosen sort key.
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Recursos
Imports S9_Telas.Classes_Diversos
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Partial Public Class UC_Saldo

#Region "Propriedades"

    Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Financeiro_Aviso_Tarefas_Saldo

    Private _Tela_Pai As UC_Telas_Financeiro

    Private WithEvents _Controlador As Classe_Saldo_Caixa_Relatorio
    Public ReadOnly Property Controlador() As Classe_Saldo_Caixa_Relatorio
        Get
            If _Controlador Is Nothing Then
                ' Cached after the first read; fails with a null reference if Configurar has not
                ' yet stored _Tela_Pai.
                _Controlador = _Tela_Pai.Tela_Pai.Controlador.Controlador_Saldo_Caixa_Relatorio
            End If
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Inicialização"

    Private _Espera_Circular As New Espera_Circular
    Private _Quantidade_Registros_Originais As Long = 0
    Private _Inicializado As Boolean = False

    ''' <summary>
    ''' Configura a Tela para a utilização desse Controle
    ''' </summary>
    Public Sub Configurar(ByVal Tela_Pai As UC_Telas_Financeiro)
        ' Salva a Tela que está solicitando o uso desse Objeto
        _Tela_Pai = Tela_Pai

        ' Configura a Tela com o Contexto de dados a ser utilizado
        Me.DataContext = Controlador
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Consumes F1 to open help for Tela_Enum and lets every other key continue routing.
    ''' </summary>
    Private Sub UC_Saldo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1 : Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Grade_Avisos(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Per-instance flag that survives repeated Loaded events, so later code in this handler
        ' runs once.
        Static _loadedOnce As Boolean = False
        If _loadedOnce Then Return
        _loadedOnce = True
    End Sub

    <DebuggerStepThrough()>
    Public Async Sub Atualizar_Grid(ByVal Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)
        System.Diagnostics.Debug.Assert(_Tela_Pai IsNot Nothing, "Variável Tela_Pai não foi Iniciada")

        ' As an Async Sub, control returns to the caller at this Await, and the caller cannot wait
        ' for the refresh to finish.
        Await Controlador.Atualizar_Aviso()
    End Sub

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Tipo_Log, Optional ByVal Buscados As String = "")
        Gravar_Log(Modulo_Log.Telas, Tela_Enum, Tipo, Nivel_Log.Usuário, Descricao, 0, 0, Buscados, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub


#End Region

    ''' <summary>
    ''' Matches the column by its header text "Caixa", so renaming the header silently stops the
    ''' swap. Sorting by Caixas_Codigo shows the code-emphasis template, and any other sort path
    ''' shows the name-emphasis one. FindResource throws if either template key is missing from the
    ''' resources.
    ''' </summary>
    Private Sub Lista_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles Lista.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim coluna2 As JaltaRioDataGridColuna_Template = e.Coluna
            If e.Coluna.Header = "Caixa" Then
                If e.SortMemberPath = "Caixas_Codigo" Then
                    coluna2.CellTemplate = Me.FindResource("Template_Caixa_Destaque_Codigo")
                Else
                    coluna2.CellTemplate = Me.FindResource("Template_Caixa_Destaque_Nome")
                End If
            End If
        End If
    End Sub
End Class
