' Hosts a WPF screen for editing one authorized-document line that belongs to the parent screen's
' controller, tracking edits with a DirtyChecker so the save button is enabled only while changes
' are pending. F2, F5 and Escape map to save, new and back. Saving writes the controller's current
' line and then brings the controller's in-memory list up to date. Validation exceptions are
' routed to the matching field and shown in a modal dialog. Leaving hides the control with an
' animation, refocuses the parent's add button and raises Tela_Fechou.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Funcoes.Objetos
Imports S9_Classes
Imports JaltaRioControls

Public Class UC_Tela_Transportadora_NFe_Novo_Doc
    Inherits UserControl

#Region "Declarações"
    ''' <summary>
    ''' Supplies the Controlador whose Controlador_Documentos_Autorizados_XML holds the line being
    ''' edited and its list, plus the button that gets focus on close.
    ''' </summary>
    Property Tela_Pai As UC_Tela_Transportadora

    ''' <summary>
    ''' Created on the first Loaded; save, new and back all call it, so they expect the control to
    ''' have loaded once.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Public Event Tela_Fechou()

#End Region

#Region "Construtores"
    Public Sub New(Tela_Pai As UC_Tela_Transportadora)

        ' Esta chamada é necessária para inicializar o designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.Tela_Pai = Tela_Pai

    End Sub
#End Region

#Region "Funções DirtyChecker"
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save stays enabled exactly while there are unsaved edits; because F2 checks this flag,
        ' F2 does nothing on a clean screen.
        B_Gravar.IsEnabled = e.Dirty
    End Sub
#End Region

#Region "Rotinas de Teclado"
    Private Sub UC_Cli_For_NFe_Novo_Documento_Autorizado_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Se alguma das teclas forem precionadas. Põe está variável como TRUE
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.F5
                If B_Novo.IsEnabled Then
                    B_Novo.Focus()
                    B_Novo_Click()
                End If

            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If

            Case Else
                ' Se alguma outra tecla foi precionada. O Handled = False para que possa ser usada para editar normalmente.
                e.Handled = False
        End Select
    End Sub
#End Region

#Region "Gravação"
    ''' <summary>
    ''' Controle starts as the save button, so errors not tied to a known field return focus there
    ''' after the dialog.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Controle As Control = B_Gravar
        Dim Mensagem_Erro As String = ""
        Dim Log_Alterou As String

        Try
            ' Must be read before Gravar_Linha, because the lookups below use the Ordem the line
            ' holds after saving.
            Dim Novo As Boolean = Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Linha.Ordem = 0

            ' SALVA O REGISTRO
            Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Gravar_Linha()

            If Novo Then
                ' For a new record, the stored entity is fetched from the context by its post-save
                ' Ordem and appended to Lista. For example, a line at Ordem 0 that holds Ordem 7
                ' after saving adds the context's Ordem 7 document.
                Dim Documento_Gravado = (From Documento In Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Contexto_Lista.Set(Of Documentos_Autorizados_XML)()
                                         Where Documento.Ordem = Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Linha.Ordem).FirstOrDefault

                Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Lista.Add(Documento_Gravado)

            Else
                ' For an existing record, the list entry with the same Ordem receives the line's
                ' values; if no entry matches, the list is left as is.
                Dim Documento_Lista = (From Documento As Documentos_Autorizados_XML In Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Lista
                                       Where Documento.Ordem = Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Linha.Ordem).FirstOrDefault

                If Not Documento_Lista Is Nothing Then
                    Transfere_Dados(Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Linha, Documento_Lista, Nothing, Nothing, True)
                End If
            End If

            ' Restarting takes the saved values as the new baseline, which disables save again.
            Call _DChecker.Start()

            ' The log names the parent's record code, not the document line.
            Log_Alterou = "Alterou o registro " & Tela_Pai.Controlador.Linha.Codigo

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros, S9_Classe_Dados.Util.Log.Enum.Telas.Cad_Transportadora_NFe_Novo_Doc, S9_Classe_Dados.Util.Log.Enum.Acao.Alterou_Registro, Log_Alterou)

        Catch Ex As Campo_Incorreto
            e.Ocorreu_Erro = True

            Mensagem_Erro = Ex.Message

            Select Case Ex.Nome_Campo
                Case "CPF"
                    Controle = CPF
                    CPF.Mensagem_Erro = Ex.Message
                Case "CNPJ"
                    Controle = CNPJ
                    CNPJ.Mensagem_Erro = Ex.Message
            End Select
        Catch Ex As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            Mensagem_Erro = Ex.Message

            Select Case Ex.Nome_Campo
                Case "Nome"
                    Controle = Nome
                    Nome.Mensagem_Erro = Ex.Message
                Case "Tipo"
                    Controle = Tipo
                    Tipo.Mensagem_Erro = Ex.Message
                Case "CPF"
                    Controle = CPF
                    CPF.Mensagem_Erro = Ex.Message
                Case "CNPJ"
                    Controle = CNPJ
                    CNPJ.Mensagem_Erro = Ex.Message
            End Select

        Catch Ex As Exception
            e.Ocorreu_Erro = True

            Mensagem_Erro = Ex.Message

        End Try

        ' A successful save exits here without showing the dialog.
        If Not e.Ocorreu_Erro Then
            Exit Sub
        End If

        ' Controle is passed so focus lands on the offending field once the dialog closes.
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "",
               Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

#End Region

#Region "Funções Botões Fechar"
    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' Returns early, leaving the current line untouched, when the user declines to discard
        ' pending edits.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return

        ' Foca no primeiro controle
        Nome.Focus()

        ' Cria um nova linha
        Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Nova_Linha()

        ' Starta o Dirty Checker Novamente (Para começar com Gravar e Novo desabilitados)
        Call _DChecker.Start()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Se a tela está em estado Dirty
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return

        ' Oculta a tela
        Ocultar_Tela(Me, 300, 0, True, AddressOf Tela_Fechada, False, Nothing)
    End Sub

    Private Sub Tela_Fechada()
        ' Focus is moved before the event is raised, so listeners see the parent already focused.
        Tela_Pai.UC_NFe.Button_Adicionar_Documento.Focus()

        RaiseEvent Tela_Fechou()
    End Sub

#End Region

#Region "Função Tela Carregada"
    Private Sub UC_Cli_For_NFe_Novo_Documento_Autorizado_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Variável que controlará se a tela já rodou alguma vez
        Static Tela_Já_Rodou_Alguma_Vez As Boolean = False

        If Tela_Já_Rodou_Alguma_Vez Then
            Exit Sub
        End If

        Tela_Já_Rodou_Alguma_Vez = True

        ' ##################
        ' DirtyChecker Setup
        ' ##################
        _DChecker = New DirtyChecker
        ' Sets this control as the container whose edits the DirtyChecker tracks.
        _DChecker.Container = Me
        _DChecker.Start()

        ' Moves focus into the first focusable element, so typing can begin right away.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

End Class
