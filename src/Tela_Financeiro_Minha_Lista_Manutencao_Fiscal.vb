' Fiscal version of the "my list" maintenance screen for receivable accounts. The constructor
' passes the receivable-maintenance log origin to the base class. It subscribes three TEF events
' raised by the controller to handlers that show a modal message, update a status line or ask
' whether to retry printing. It also hides the dock/undock button. The overrides plug in the
' fiscal search screen and gate the configuration screen behind a permission check. They also turn
' off print prompting, relabel and collapse grid columns, and switch off some receipt options
' after the base sets up receiving.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Funcoes
Imports TXTextControl
Imports System.Threading.Tasks

Public Class Tela_Financeiro_Minha_Lista_Manutencao_Fiscal
    Inherits Tela_Financeiro_Minha_Lista_Manutencao

    Sub New(Controlador As Classe_Financeiro_Contas_Manutencao_v2_Fiscal, Optional Titulo_Acao As String = Nothing, Optional Estilo_Datagrid As String = Nothing, Optional UserControl_Lateral As UserControl = Nothing, Optional UserControl_Lateral_Minha_Lista As UserControl = Nothing)
        MyBase.New(Enumerador.Tela_Origem_Logs.Financeiro_Manutencao_Receber, Controlador, Titulo_Acao, Estilo_Datagrid, UserControl_Lateral, UserControl_Lateral_Minha_Lista, Nothing)
        ' The handlers stay attached for as long as the controller holds this screen; nothing here
        ' removes them.
        AddHandler Controlador.TEF_Confirmar_Acao_Usuario, AddressOf TEF_Confirmar_Acao_Usuario
        AddHandler Controlador.TEF_Tentar_Novamente_Impressao, AddressOf TEF_Tentar_Novamente_Impressao
        AddHandler Controlador.TEF_Informar_Status, AddressOf TEF_Informar_Status

        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
    End Sub

    Protected Overrides Function Instanciar_Tela_Busca(Controlador As IControlador_Financeiro_Busca, Tela_Raiz_Pai As Controls.Grid, Tela_Em_Si_Pai As Controls.Grid) As AccountsSearchScreen
        ' Plugs the fiscal search screen into the base class. The permission checker is passed as
        ' Nothing and automatic closing is on.
        Return New Tela_Financeiro_Contas_Busca_Fiscal(Controlador, Nothing, True, Tela_Raiz_Pai, Tela_Em_Si_Pai)
    End Function

    Public Overrides Sub Clicou_Menu_Configurar()
        ' Only the Receber case is handled, so for any other Tipo_RecPag the menu click does
        ' nothing.
        Select Case Controlador.Controlador_Dados.Tipo_RecPag
            Case Pagar_Receber.Receber

                ' Without the receivable-maintenance permission, a notice naming the current
                ' user's nickname is shown and the method returns before the configuration screen
                ' is built.
                If Classe_Permissoes_Telas_Configuracao.MANUTENCAO_CONTAS_RECEBER = False Then
                    Dialogo.Exibir(Tela_Raiz,
                                   Tela_Em_Si,
                                   "Atenção",
                                   "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                                   Nothing,
                                   Nothing,
                                   False,
                                   "",
                                   Tamanhos_Dialogo_Modal.Pequeno,
                                   Nothing,
                                   Me.MenuItem_Opcoes,
                                   Nothing,
                                   "",
                                   Windows.TextAlignment.Center,
                                   False,
                                   True,
                                   False)

                    Return
                End If

                ' The fiscal configuration screen is built on the controller's current maintenance
                ' settings object.
                Dim Tela_Configurar As New UC_Financeiro_Manutencao_Receber_Configuracao_Fiscal(Controlador_Dados.Configuracoes_Manutencao)
                Modulo_Animacoes.Exibir_Tela(Tela_Configurar, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End Select
    End Sub

    ''' <summary>
    ''' Together with Sempre_Imprimir below, this gives False, so the base flow neither asks about
    ''' printing nor prints automatically.
    ''' </summary>
    Protected Overrides Function Perguntar_Por_Impressao() As Boolean
        Return False
    End Function

    Protected Overrides Function Sempre_Imprimir() As Boolean
        Return False
    End Function

    Protected Overrides Async Function Formas_Recebimento_Confirmou() As Task
        Await MyBase.Formas_Recebimento_Confirmou()
    End Function

    Protected Overrides Sub Alterar_Visibilidade_Colunas()
        Dim Lista_Visibilidade As List(Of Integer) = Nothing

        ' Columns are matched by their Tag value, not their position; every tag in this list is
        ' collapsed in both grids.
        Lista_Visibilidade = New List(Of Integer)({10, 12, 18, 20, 21, 22, 23, 28, 32, 33, 40})

        ' FirstOrDefault gives Nothing when no column has that Tag, so each grid must contain
        ' columns tagged 16 and 17 or setting Header fails.
        DataGrid_Lista_Filtrada.Columns.FirstOrDefault(Function(F As JaltaRioControls.JaltaRioDataGridColumn) F.Tag = 16).Header = "Valor Rec"
        DataGrid_Lista_Filtrada.Columns.FirstOrDefault(Function(F As JaltaRioControls.JaltaRioDataGridColumn) F.Tag = 17).Header = "Data Rec"

        DataGrid_Minha_Lista.Columns.FirstOrDefault(Function(F As JaltaRioControls.JaltaRioDataGridColumn) F.Tag = 16).Header = "Valor Rec"
        DataGrid_Minha_Lista.Columns.FirstOrDefault(Function(F As JaltaRioControls.JaltaRioDataGridColumn) F.Tag = 17).Header = "Data Rec"

        If Lista_Visibilidade IsNot Nothing Then
            ' With Option Strict Off, Coluna.Tag is compared to the integer through late binding.
            ' Exit For stops at the first match, so if two columns share tag 10, only the first is
            ' collapsed in each grid.
            For Each Coluna_Visibilidade As Integer In Lista_Visibilidade
                For Each Coluna As JaltaRioControls.JaltaRioDataGridColumn In DataGrid_Lista_Filtrada.Columns
                    If Coluna.Tag = Coluna_Visibilidade Then
                        Coluna.Visibility = Windows.Visibility.Collapsed
                        Exit For
                    End If
                Next
                For Each Coluna As JaltaRioControls.JaltaRioDataGridColumn In DataGrid_Minha_Lista.Columns
                    If Coluna.Tag = Coluna_Visibilidade Then
                        Coluna.Visibility = Windows.Visibility.Collapsed
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub

    Protected Overrides Sub Configura_Recebimento_Pagamento(Lista_Selecionada As ObjectModel.ObservableCollection(Of S9_Classe_Dados.IFinanceiro_Contas))
        MyBase.Configura_Recebimento_Pagamento(Lista_Selecionada)

        ' These flags are set after the base call, so they replace whatever it assigned; vale,
        ' notebook account and unidentified entries are not offered here.
        _Formas_Recebimento.Controlador.Configuracoes.Permite_Vale = False
        _Formas_Recebimento.Controlador.Configuracoes.Permite_Conta_Caderno = False
        _Formas_Recebimento.Controlador.Configuracoes.Permite_Lancamento_Nao_Identificado = False
    End Sub

#Region "Estrutura TEF"
    Public Sub TEF_Confirmar_Acao_Usuario(Mensagem As String)
        ' Shows a message with a single "OK" button; the result is not used.
        Dialogo_Modal.Mostrar(
            "TEF",
            Mensagem,
            Nothing,
            Nothing,
            Nothing,
            False,
            "OK",
            Tamanhos_Dialogo_Modal.Pequeno
        )
    End Sub

    Public Sub TEF_Informar_Status(Mensagem As String)
        ' An empty or whitespace-only message hides the auxiliary line. The text is still
        ' assigned, so a later non-empty message makes it visible again.
        Espera_Recebimento.Mensagem_Auxilixar.Visibility = If(String.IsNullOrWhiteSpace(Mensagem),
                                                             Windows.Visibility.Collapsed,
                                                             Windows.Visibility.Visible
                                                             )

        Espera_Recebimento.Mensagem_Auxilixar.Text = Mensagem
    End Sub

    Public Sub TEF_Tentar_Novamente_Impressao(ByRef Continuar As Boolean)
        Dim RESPOSTA_TEF As String = Dialogo_Modal.Mostrar(
            "TEF",
            "Houve um erro na impressão do cupom. Tentar novamente?",
            Nothing,
            {"Sim", "Não"},
            Nothing,
            False,
            "OK",
            Tamanhos_Dialogo_Modal.Pequeno
        )

        ' Continuar is set through ByRef back to the event raiser. It is True only when the dialog
        ' returns exactly "Sim"; "Não" or any other value gives False.
        Continuar = RESPOSTA_TEF = "Sim"
    End Sub
#End Region
End Class
