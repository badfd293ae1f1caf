' Code-behind for the accounts-receivable notice sub-screen, whose data and bindings come from the
' receivables controller owned by the grandparent screen. Configurar stores the parent and binds
' the view, and that first binding read resolves and caches Controlador. The screen forwards
' refresh requests to the controller, opens help on F1, swaps a column's cell template when
' sorting changes, and writes log entries tagged with Tela_Enum.
#Region " Imports "

Imports System.ComponentModel
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

#End Region

Partial Public Class UC_Contas_Receber

#Region " Declarações "

  Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Aviso_Contas_Receber

  ' Esta tela no caso é sub-tela, então, vou manter aqui o controlador da tela mãe
  Private _Tela_Pai As UC_Telas_Financeiro
  Public ReadOnly Property Tela_Pai As UC_Telas_Financeiro
    Get
      Return _Tela_Pai
    End Get
  End Property

  Private WithEvents _Controlador As Classe_Aviso_Contas_Receber
  ''' <summary>
  ''' The first read copies the reference from Tela_Pai.Tela_Pai.Controlador. After that the cached
  ''' one is returned even if that source changes, and a read before Configurar throws.
  ''' </summary>
  Public ReadOnly Property Controlador As Classe_Aviso_Contas_Receber
    Get
      If _Controlador Is Nothing Then
        _Controlador = Me.Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Contas_Receber
      End If
      Return _Controlador
    End Get
  End Property

  Private _Espera_Circular As New Espera_Circular

  ' Variavel para controlar se esta inicializado
  Private _Quantidade_Registros_Originais As Long = 0
  Private _Inicializado As Boolean = False

#End Region

#Region " Inicialização "

  Public Sub Configurar(Tela_Pai As UC_Telas_Financeiro)

    _Tela_Pai = Tela_Pai

    ' Configura o binding dos dados de gravação manual
    Me.DataContext = Controlador

  End Sub

#End Region

#Region " Tela "

  Private Sub UC_Contas_Receber_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    ' Pre-set so that F1 is swallowed; other keys are released again in Case Else.
    e.Handled = True

    Select Case e.Key

      Case Key.F1
        Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

      Case Else
        e.Handled = False

    End Select
  End Sub

  ''' <summary>
  ''' Ocorre quando  a tela é carregada
  ''' </summary>
  Private Sub Tela_Grade_Avisos(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    ' VB keeps this Static per instance, so a second Loaded on the same control exits at once.
    Static Carregada As Boolean = False
    If Carregada Then Exit Sub
    Carregada = True

  End Sub

#End Region

#Region " Atualizar Grid "

  ''' <summary>
  ''' Because this is an Async Sub, the caller cannot await the refill or observe its exceptions.
  ''' </summary>
  Public Async Sub Atualizar_Grid(Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)

    Await Controlador.Preencher_Contas_Receber_Async(Configuracoes_Funcionarios)

  End Sub

  Private Sub MoveFocusAndNotifySearchDone()
    Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    Tela_Pai.Incrementa_Pesquisa_Terminada()
  End Sub

  Private Sub Lista_Alterou_Ordenacao(ByVal coluna As Object, ByVal e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles Lista.Alterou_Ordenacao
    If TypeOf (e.Coluna) Is JaltaRioControls.JaltaRioDataGridColuna_Template Then
      Dim Coluna_Template As JaltaRioControls.JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Template)

      ' Only a template column headed Fornecedor is changed. Codigo_Cli_For as the sort path shows
      ' the code-highlight template, while any other path, such as a name, shows the
      ' name-highlight one. FindResource throws if either key is absent.
      If e.Coluna.Header = "Fornecedor" Then
        If e.SortMemberPath = "Codigo_Cli_For" Then
          Coluna_Template.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Codigo")
        Else
          Coluna_Template.CellTemplate = Me.FindResource("Template_Cliente_Destaque_Nome")
        End If
      End If
    End If
  End Sub

#End Region

#Region " Log "

  Public Sub Grava_Log(Descricao As String,
                       Tipo As Funcoes_Util_Dados.Tipo_Log,
                       Optional Buscados As String = "")
    ' Callers give only the description, the type and optional searched text, which is empty when
    ' omitted. The module, the level, the two zero arguments and the branch Ordem are fixed here.
    Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Telas_Completas,
                                  Tela_Enum,
                                  Tipo,
                                  Funcoes_Util_Dados.Nivel_Log.Detalhado,
                                  Descricao,
                                  0,
                                  0,
                                  Buscados,
                                  Ambiente.Filial_Atual.Instancia.Ordem)
  End Sub


#End Region

End Class
