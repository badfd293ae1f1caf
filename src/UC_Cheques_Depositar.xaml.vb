' Code-behind for a sub-screen that shows cheques awaiting deposit, bound to a controller taken
' from the screen two levels up. Configurar must run first: it stores the parent, and setting
' DataContext then reads Controlador, which goes through Tela_Pai.Tela_Pai. Atualizar_Grid passes
' the employee's notice settings to that controller to refill the list. The screen itself only
' opens F1 help, swaps the client column's template when sorting changes, and writes logs under
' Tela_Enum.
#Region " Imports "

Imports System.ComponentModel
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

#End Region

Partial Public Class UC_Cheques_Depositar

#Region " Declarações "

  Public Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Aviso_Cheques_Depositar

  ' Esta tela no caso é sub-tela, então, vou manter aqui o controlador da tela mãe
  Private _Tela_Pai As UC_Telas_Financeiro
  Public ReadOnly Property Tela_Pai As UC_Telas_Financeiro
    Get
      Return _Tela_Pai
    End Get
  End Property

  Private WithEvents _Controlador As Classe_Aviso_Cheques_Depositar
  ''' <summary>
  ''' Resolved on first read from the grandparent screen's controller and then cached. Reading it
  ''' before Configurar has set Tela_Pai throws a null reference, and a later change of parent is
  ''' not picked up.
  ''' </summary>
  Public ReadOnly Property Controlador As Classe_Aviso_Cheques_Depositar
    Get
      If _Controlador Is Nothing Then
        _Controlador = Me.Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Cheques_Depositar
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

  Private Sub UC_Cheques_Depositar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    ' Handled starts as True so F1 is consumed; Case Else clears it so every other key keeps
    ' routing.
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
    ' VB keeps a Static local in an instance method once per control, so only the first Loaded
    ' event on this instance gets past the check.
    Static Carregada As Boolean = False
    If Carregada Then Exit Sub
    Carregada = True

  End Sub

#End Region

#Region " Atualizar Grid "

  ''' <summary>
  ''' Being an Async Sub, it returns to the caller at the Await, and the caller can neither wait for
  ''' the refill nor catch its exceptions.
  ''' </summary>
  Public Async Sub Atualizar_Grid(Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)

    Await Controlador.Preencher_Lista_Cheques_Depositar_Async(Configuracoes_Funcionarios)

  End Sub

  Private Sub MoveFocusAndNotifySearchDone()
    Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    Tela_Pai.Incrementa_Pesquisa_Terminada()
  End Sub

  Private Sub Lista_Alterou_Ordenacao(ByVal coluna As Object, ByVal e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles Lista_Cheques_Depositar.Alterou_Ordenacao
    If TypeOf (e.Coluna) Is JaltaRioControls.JaltaRioDataGridColuna_Template Then
      Dim Coluna_Template As JaltaRioControls.JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Template)

      ' Example: sorting the Cliente column by Codigo_Cli_For shows the code-highlight template,
      ' and sorting it by any other member path shows the name-highlight one. FindResource throws
      ' if the key is missing.
      If e.Coluna.Header = "Cliente" Then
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
