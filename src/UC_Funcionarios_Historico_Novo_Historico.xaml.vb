' Provides a WPF form for adding an entry to an employee's history, bound directly to the parent
' screen's history controller. A DirtyChecker watches the form's fields and enables the save
' button only while there are unsaved edits. Leaving the form or starting a new entry first asks
' before discarding those edits. Saving writes the line, reloads the history for the parent's
' current record, resets the change baseline and writes two log entries. Validation failures are
' routed back to the offending field.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports System.Data.SqlClient
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Recursos
Imports S9_Classe_Dados
Imports JaltaRio_Boletos
Imports S9_Excecao
Imports S9_DirtyChecker

Public Class UC_Funcionarios_Historico_Novo_Historico

#Region "Declarações"

    Private _Tela_Pai As Tela_Funcionarios
    Private _Controlador As Classe_Funcionarios_Historico

    ''' <summary>
    ''' Gets its container in Loaded. Its DirtyChanged event is the only thing that toggles
    ''' B_Gravar.
    ''' </summary>
    Private WithEvents _DChecker As New DirtyChecker

    Public ReadOnly Property Controlador As Classe_Funcionarios_Historico
        Get
            Return _Controlador
        End Get
    End Property

    Public Sub New(ByVal Tela_Pai As Tela_Funcionarios)
        InitializeComponent()

        _Tela_Pai = Tela_Pai
        _Controlador = _Tela_Pai.Controlador.Controlador_Historico
        ' The XAML bindings read and write the controller's current line, so fields and controller
        ' share one state.
        Me.DataContext = _Controlador

    End Sub

#End Region

#Region "Rotinas"

#Region "Rotinas de Manipulação"

    Private Sub B_Novo_Click() Handles B_Novo.Click

        ' A False result means the user chose to keep the unsaved edits, so nothing is reset.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then
            Exit Sub
        End If

        Funcoes.Limpa_Mensagens_Erro(Tela_Em_Si)

        ' The new line is tied to the Ordem of the employee currently selected on the parent
        ' screen.
        Me.Controlador.Nova_Linha(_Tela_Pai.Controlador.Linha.Ordem)

        Data.Focus()

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Dim Mensagem_Erro As String = String.Empty
        Dim Objeto As Control = B_Gravar
        Dim Texto_Log As String
        Dim Texto_Log_Grande As String

        Try
            Dim Inclusao As Boolean = Me.Controlador.Situacao_Linha = Situacao_Linha.Cadastrada_Incluida

            Me.Controlador.Gravar_Linha()

            ' Reloads with the parent's Ordem so the saved row appears alongside the existing
            ' history.
            Me.Controlador.Pesquisar(_Tela_Pai.Controlador.Linha.Ordem, True)

            B_Novo.Focus()

            ' Restarting makes the just-saved values the clean baseline, which disables B_Gravar
            ' until the next edit.
            _DChecker.Start()

            Texto_Log = "Cargo: " & Me.Controlador.Linha.Cargo & ", Salario: " & Me.Controlador.Linha.Salario & ", Descricao: " & Me.Controlador.Linha.Descricao & "."

            _Tela_Pai.Grava_Log("Adicionou um histórico. " & Texto_Log, Funcoes_Util_Dados.Tipo_Log.Alteracao)

            Texto_Log_Grande = "Alterou o registro " & _Tela_Pai.Controlador.Linha.Codigo

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Funcionarios, S9_Classe_Dados.Util.Log.[Enum].Telas.GERAL, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.NENHUMA, Texto_Log_Grande)

            ' On success this return skips the error dialog below.
            Exit Sub

        Catch Err As Excecoes.Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True

            Mensagem_Erro = Err.Message

            ' The exception's field names must match these literals exactly. Any other name keeps
            ' Objeto as B_Gravar and sets no field message.
            Select Case Err.Nome_Campo
                Case "Data"
                    Objeto = Data
                    Data.Mensagem_Erro = Err.Message
                Case "Salário"
                    Objeto = Salario
                    Salario.Mensagem_Erro = Err.Message
                Case "Cargo"
                    Objeto = Cargo
                    Cargo.Mensagem_Erro = Err.Message
                Case "Descrição"
                    Objeto = Descricao
                    Descricao.Mensagem_Erro = Err.Message

            End Select

        Catch e1 As Exception
            e.Ocorreu_Erro = True
            Mensagem_Erro = e1.Message

        End Try

        ' Reached only after an exception, passing the failing control or B_Gravar.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then
            Exit Sub
        End If

        ' Hides this form over 200 ms, then returns focus to the parent's add-history button.
        Modulo_Animacoes.Ocultar_Tela(Me, 200, 0, True, Sub() _Tela_Pai.UC_Historico.B_Adicionar_Historico.Focus(), False, Nothing)

    End Sub

    Private Sub UC_Funcionarios_Historico_Novo_Historico_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset in Case Else, so only F2, F5 and Escape are consumed.
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.F5
                B_Novo_Click()

            Case Key.Escape
                B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region

#Region "Rotinas"

    Private Sub UC_Funcionarios_Historico_Novo_Historico_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value between calls, so this setup runs once even if Loaded
        ' fires again when the control re-enters the visual tree.
        Static Jah_Foi_Carregada As Boolean = False
        If Jah_Foi_Carregada = True Then
            Exit Sub
        End If
        Jah_Foi_Carregada = True

        _DChecker.Container = Me
        _DChecker.Start()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' e.Dirty is True while any watched field differs from the baseline.
        B_Gravar.IsEnabled = e.Dirty

    End Sub

#End Region

#End Region

End Class
