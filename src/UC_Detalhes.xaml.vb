' Shows the detail grid of collection-notice steps and, when a row's origin or show button is
' clicked, opens the linked screen for that row. Configurar must run first: it stores the parent
' screen and binds the DataContext to the controller, which the Controlador property fetches from
' the parent's parent and then caches. Every linked screen is shown over the grandparent's root
' and content with the same animation arguments. F1 and the log writer both use Tela_Enum to
' identify this screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports JaltaRioControls
Imports JaltaRio_Funcoes

Public Class UC_Detalhes
    Inherits UserControl

#Region "Declarações"

    ''' <summary>
    ''' Identifies this screen both for the F1 help lookup and for entries written by Grava_Log.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Detalhes_Avisos_Cobranca


    Private _Tela_Pai As UC_Telas_Financeiro
    Public ReadOnly Property Tela_Pai() As UC_Telas_Financeiro
        Get
            Return _Tela_Pai
        End Get
    End Property

    Private WithEvents _Controlador As Classe_Aviso_Cobranca_Detalhes
    Public ReadOnly Property Controlador() As Classe_Aviso_Cobranca_Detalhes
        Get
            ' The controller is fetched through Tela_Pai.Tela_Pai, so reading this property before
            ' Configurar sets _Tela_Pai fails on a null parent. Once cached, the field keeps that
            ' instance even if the grandparent's controller later changes.
            If _Controlador Is Nothing Then
                _Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Cobranca_Detalhes
            End If
            Return _Controlador
        End Get
    End Property

    Private _Espera_Circular As New Espera_Circular

#End Region
#Region "Variaveis"
    Private _Quantidade_Registros_Originais As Long = 0
#End Region
#Region "Inicializa"

    Private _Inicializado As Boolean = False

    Public Sub Configurar(ByVal Tela_Pai As UC_Telas_Financeiro)
        _Tela_Pai = Tela_Pai
        ' _Tela_Pai is assigned first because the Controlador getter reads it to resolve the
        ' DataContext.
        Me.DataContext = Controlador
    End Sub

#End Region
#Region "Eventos"

    ''' <summary>
    ''' Compares the row's Tela_Origem against codes read from the enumeration with Ler_Codigo. An
    ''' origin that matches no case falls through the Select, and nothing is opened.
    ''' </summary>
    Private Sub Origem_Clicada(sender As Object, e As Botao_Clicado_EventArgs)
        Dim Item_View As View_Financeiro_Cobranca_Passos = CType(e.Item, View_Financeiro_Cobranca_Passos)

        Select Case Item_View.Tela_Origem
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Outra), Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Nota_Fiscal_Cliente)
                ' Manually entered origins have no linked record, so a small modal message is
                ' shown instead. The message is shown over this control's parent, not the
                ' grandparent used by the other cases.
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Gravado manualmente na tela de Lançamento de Recebíveis.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno)

            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Aviso_Cobranca), Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Conta_A_Pagar)
                Dim Tela As New Tela_Link_Financeiro_Contas(Item_View.Ordem_Conta, True, False, False, False)
                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela.B_Voltar)

            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Fluxo_Caixa)
                Dim Tela As New Tela_Link_Caixa(Item_View.Ordem_Conta, False)
                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela.B_Voltar)

            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Fluxo_Movimento)
                ' The row's Ordem_Conta refers to the financial entry, so the grandparent's
                ' controller first converts it to the matching movement order before the movement
                ' screen opens.
                Dim Ordem_Movimento As Integer = Tela_Pai.Tela_Pai.Controlador.Retorna_Ordem_Movimento_Referente_Financeiro(Item_View.Ordem_Conta)
                Dim Tela As New Tela_Link_Movimento(Ordem_Movimento, True, False)
                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela.B_Voltar)

            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Credito_Cliente_Devolver), Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Credito_Cliente_Baixar)
                Dim Tela As New Tela_Link_Credito_Cliente(Item_View.Ordem_Conta, True, True)
                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela.B_Voltar)
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Conta_Caderno)
                Dim Tela As New Tela_Link_Conta_Caderno(Item_View.Ordem_Conta, True)
                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela.B_Voltar)
            Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Parcela_Pagar), Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem.Parcela_Receber)
                Dim Tela As New Tela_Link_Financeiro_Contas(Item_View.Ordem_Conta, True, False, False, False)
                Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela.B_Voltar)
        End Select
    End Sub

    Private Sub UC_Detalhes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set up front and cleared in Case Else, so only F1 is consumed and every other
        ' key keeps routing to parent elements.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Grade_Avisos(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method persists per instance, so later Loaded events on
        ' this control skip the guard after the first one.
        Static Inicializado As Boolean
        If Inicializado Then Exit Sub
        Inicializado = True
    End Sub

    Private Sub Mostrar_Clicado(sender As Object, e As Botao_Clicado_EventArgs)
        Dim Item_View As View_Financeiro_Cobranca_Passos = CType(e.Item, View_Financeiro_Cobranca_Passos)
        ' Opens the financial accounts link screen for the row whatever its origin, unlike
        ' Origem_Clicada, which chooses the screen by origin.
        Dim Tela As New Tela_Link_Financeiro_Contas(Item_View.Ordem_Conta, True, False, False, False)
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela.B_Voltar)
    End Sub

    Public Async Sub Atualizar_Grid(ByVal Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)

    End Sub

#End Region
#Region "Log"

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Tipo_Log, Optional Buscados As String = "")
        ' Writes a normal-level screen log tagged with this screen's enum and the current branch's
        ' Ordem. Buscados is empty unless the caller supplies it.
        Gravar_Log(Modulo_Log.Telas, Tela_Enum, Tipo, Nivel_Log.Normal, Descricao, 0, 0, Buscados, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

#End Region

    ''' <summary>
    ''' For the template column headed "Cliente", the cell template follows the sort key. Sorting by
    ''' Codigo_Cliente applies Template_Cliente_Destaque_Codigo, and any other sort path applies
    ''' Template_Cliente_Destaque_Nome. All other columns keep their templates.
    ''' </summary>
    Private Sub Grid_Detalhes_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles Grid_Detalhes.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template As JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioDataGridColuna_Template)
            If e.Coluna.Header = "Cliente" Then
                If e.SortMemberPath = "Codigo_Cliente" Then
                    Coluna_Template.CellTemplate = FindResource("Template_Cliente_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = FindResource("Template_Cliente_Destaque_Nome")
                End If
            End If
        End If
    End Sub
End Class
