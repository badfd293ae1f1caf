' User control for correcting the entry row held by the controller of its enclosing
' AccountEntryScreen. A dirty checker watches the content grid and enables the save button only
' while there are changes. It is restarted on first load and after each successful save. Saving
' turns on the controller's correction flag, writes the row and logs a summary. Leaving asks about
' unsaved changes, discards the row's edits and hides the screen; F2 and Escape are shortcuts for
' save and back.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes

Public Class Tela_Contas_Pagar_Receber_Lancamento_Correcao
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The constructor replaces this instance so its Container can be set after
    ''' InitializeComponent.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    Private ReadOnly Property Tela_Pai() As AccountEntryScreen
        Get
            ' Static caches the parent across calls; the tree search repeats only while it still
            ' returns Nothing.
            Static Pai As AccountEntryScreen
            If Pai Is Nothing Then
                Pai = JaltaRio_Funcoes.Arvore_Logica.Localiza_Logical_Parent(Of AccountEntryScreen)(Me, Nothing)
            End If
            Return Pai
        End Get
    End Property

    Private Sub B_Voltar_Corrigir_Conta_Click() Handles B_Voltar_Corrigir_Conta.Click
        ' A False result means the user chose to stay, so nothing is discarded or hidden.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Corrigir_Conta, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub
        DirectCast(Tela_Pai.Controlador, S9_Classes.Classe_Financeiro_Contas_v2).Descartar_Aleracoes_Linha()
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub B_Gravar_Corrigir_Conta_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_Corrigir_Conta.Valida_Gravacao
        ' Starts as failed, so any exception leaves the error flag set; only a complete run clears
        ' it.
        e.Ocorreu_Erro = True
        Try
            ' The flag is set before Gravar_Linha so the write runs in correction mode.
            Tela_Pai.Controlador.Corrigir_Dados = True
            Tela_Pai.Controlador.Gravar_Linha()
            Dim Controlador As S9_Classes.Classe_Financeiro_Contas_Lancamento_v2 = Tela_Pai.Controlador
            Dim Linha As S9_Classe_Dados.Financeiro_Contas = Controlador.Linha
            ' The label reads "Fornecedor" for the payables origin and "Cliente" otherwise; a
            ' value of 1234567.5 formats as 1,234,567.50 under a culture that uses comma grouping.
            Dim Msg As String = "Corrigiu registro. Filial: " & Controlador.Detalhe_Filial.Valor_Chave & ". Descrição: " & Linha.Descricao & If(Tela_Pai.Tela_Enum = Enumerador.Tela_Origem_Logs.Logs_Consulta_Contas_Pagar, ". Fornecedor: ", ". Cliente: ") & Controlador.Detalhe_Cli_For.Valor_Chave & ". Valor: " & Format(Linha.Valor_Base, "###,###,##0.00")
            Msg &= String.Format(" Caixa: {0}, Cartão {1}, Multa {2:#,##0.00}, Juros {3:#,##0.00}, Desconto {4:#,##0.00}, Protesto {5:#,##0.00}", Controlador.Detalhe_Caixa.Valor_Detalhe, Controlador.Detalhe_Cartao.Valor_Detalhe, Linha.Valor_Multa, Linha.Valor_Juros, Linha.Valor_Desconto, Linha.Valor_Protesto)
            ' The same payables-or-receivables test picks which screen the log entry is filed
            ' under.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, If(Tela_Pai.Tela_Enum = Enumerador.Tela_Origem_Logs.Logs_Consulta_Contas_Pagar, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Contas_Pagar_Lancamento_Corrige, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Contas_Receber_Lancamento_Corrige), S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Salva_Linha, Msg)
            ' Restarting makes later edits count from the saved values.
            Reiniciar_DChequer()
            e.Ocorreu_Erro = False
        Catch Ex As Exception
            ' The exception message goes to a dialog, and the error flag stays True.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Corrigir_Conta, "Erro", Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Gravar_Corrigir_Conta)
        End Try
    End Sub

    Private Sub Tela_Contas_Pagar_Receber_Lancamento_Correcao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F2
                ' The button is enabled only while the dirty checker reports changes, so F2 does
                ' nothing on an unchanged form.
                If B_Gravar_Corrigir_Conta.IsEnabled Then
                    B_Gravar_Corrigir_Conta.Gravar(False)
                End If
            Case Key.Escape
                ' Escape goes through the same confirmation as clicking back.
                If B_Voltar_Corrigir_Conta.IsVisible AndAlso B_Voltar_Corrigir_Conta.IsEnabled Then
                    B_Voltar_Corrigir_Conta_Click()
                End If
        End Select
    End Sub

    Private Sub Tela_Contas_Pagar_Receber_Lancamento_Correcao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the tree; the static flag keeps the
        ' baseline from being reset then.
        Static _Indicador_De_Carga_Concluido As Boolean
        If _Indicador_De_Carga_Concluido Then Exit Sub
        _Indicador_De_Carga_Concluido = True
        Reiniciar_DChequer()
    End Sub

    Public Sub Reiniciar_DChequer()
        _DChecker.Start()
    End Sub

    Public Sub New()
        ' O Visual Studio Designer exige a seguinte chamada.
        InitializeComponent()
        ' Inclua todos os inicializadores adicionados após a chamada InitializeComponent().
        _DChecker = New S9_DirtyChecker.DirtyChecker
        ' The checker tracks edits to controls inside this grid.
        _DChecker.Container = Grid_Conteudo_Correcao
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Corrigir_Conta.IsEnabled = e.Dirty
    End Sub

    Private _Ajuda As Ajuda_Pagar_Receber_Lancamento_Correcao
    Private Sub B_Ajuda_Corrigir_Dados_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Corrigir_Dados.MouseUp
        ' A new popup is created only when none exists or the last one was closed, so repeated
        ' clicks open no duplicates.
        If _Ajuda Is Nothing OrElse _Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda = New Ajuda_Pagar_Receber_Lancamento_Correcao
            _Ajuda.Mostrar(Me, B_Ajuda_Corrigir_Dados)
        End If
    End Sub
End Class
