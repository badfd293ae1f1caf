' Edits a single appointment inside a Tela_Compromissos parent, which is found by walking up the
' visual tree, and hands all data work to that parent's Controlador_Compromissos. A DirtyChecker
' watches the controls and keeps the save button enabled only while something has changed. Saving
' and deleting both check the user's permission first, then close through Button_Voltar_Click, so
' every exit passes through the Antes_Fechar handler. That handler asks about unsaved changes,
' hides the view with an animation and finally raises Fechou_Tela_Compromisso. Validation
' exceptions from the controller are mapped to the field they name, which gets the error message
' and the focus.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_DirtyChecker
Imports JaltaRio_Classe_Dados.Excecoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Funcoes.Ampulheta
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Seguranca
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRio_Funcoes.Arvore_Visual

Partial Public Class UC_Compromissos_Edicao

#Region "VARIAVEIS GLOBAIS" '====================================================================================================

    ''' <summary>
    ''' Tracks changes to everything under this control (Container is set in the constructor);
    ''' WithEvents lets DirtyChanged drive Button_Gravar.IsEnabled.
    ''' </summary>
    Private WithEvents _DC As New DirtyChecker

    ''' <summary>
    ''' Cache for the Tela_Pai lookup, filled on first access.
    ''' </summary>
    Private _Tela_Pai As Tela_Compromissos

#End Region

#Region "EVENTOS" '====================================================================================================

    ''' <summary>
    ''' Raised only after the hide animation started in the Antes_Fechar handler completes, so
    ''' listeners see the view already gone.
    ''' </summary>
    Event Fechou_Tela_Compromisso()

#End Region

#Region "PROPRIEDADES" '====================================================================================================

    Private ReadOnly Property Tela_Pai() As Tela_Compromissos
        Get
            ' The ancestor search runs only while nothing is cached; if it yields Nothing, the
            ' search is repeated on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of Tela_Compromissos)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

#End Region

#Region "PROCEDIMENTOS/FUNCOES" '====================================================================================================

#End Region

#Region "BOTOES" '====================================================================================================

    ''' <summary>
    ''' Goes through Botoes_Controle_Tela.Fechar instead of hiding directly, so the Antes_Fechar
    ''' handler decides whether and how the view closes.
    ''' </summary>
    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click
        Botoes_Controle_Tela.Fechar()
    End Sub

    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao
        ' Failure is assumed up front, so the permission exit and every Catch branch report an
        ' error to the button; the flag is cleared only after a successful save.
        e.Ocorreu_Erro = True
        ' An Ordem of 0 means the record has not been stored yet, so insert permission is checked;
        ' otherwise alter permission is checked.
        If Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Compromissos", If(Tela_Pai.Controlador_Compromissos.Linha.Ordem = 0, Classe_Segurancas.Tipo_Funcao.Incluir, Classe_Segurancas.Tipo_Funcao.Alterar), Button_Gravar, "", True) = False Then
            Exit Sub
        End If

        Try
            ' Any answer other than "Alterar este" falls into Case Else and saves the whole group
            ' through Gravar_Grupo_Compromissos.
            If Tela_Pai.Controlador_Compromissos.Linha.Ordem_Repeticao > 0 Then 'Pergunta se quer alterar apenas este compromisso ou todos do grupo
                Dim Bt = Dialogo_Modal.Mostrar("Atenção", "Este compromisso faz parte de um grupo de compromissos. O que deseja fazer?", Button_Gravar, {"Alterar este", "Alterar Todos"},
                                          {"Estilo_Botao_Busca", "Estilo_Botao_Busca"}, False, "Alterar este", Tamanhos_Dialogo_Modal.Pequeno)
                Select Case Bt
                    Case "Alterar este"
                        Tela_Pai.Controlador_Compromissos.Gravar_Compromisso()
                    Case Else
                        Tela_Pai.Controlador_Compromissos.Gravar_Grupo_Compromissos()
                End Select
            Else
                Tela_Pai.Controlador_Compromissos.Gravar_Compromisso()
            End If

            ' Restarting the checker makes the saved state the new baseline, so the close that
            ' follows does not ask about unsaved changes.
            _DC.Start()

            e.Ocorreu_Erro = False
            Button_Voltar_Click()

        Catch ex As Campo_Obrigatorio_Branco
            ' Focus falls back to Button_Voltar when the field name is unmatched. "Funcionário"
            ' matches but marks no field, so it also ends on Button_Voltar.
            Dim Control_Erro As Control = Button_Voltar
            Select Case ex.Nome_Campo
                Case "Funcionário"
                Case "Assunto"
                    Control_Erro = TextBox_Assunto
                    TextBox_Assunto.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Control_Erro = Data_Inicial
                    Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Control_Erro = Data_Final
                    Data_Final.Mensagem_Erro = ex.Message
                Case "Intervalo da Repetição"
                    Control_Erro = ComboBox_Intervalo_Repetir
                    ComboBox_Intervalo_Repetir.Mensagem_Erro = ex.Message
                Case "Data Final da Repetição"
                    Control_Erro = Data_Final_Repeticao
                    Data_Final_Repeticao.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Raiz, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Control_Erro, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Campo_Incorreto
            ' Here the fallback focus target is Button_Gravar; only "Data" and "Data Final da
            ' Repetição" mark a field.
            Dim Control_Erro As Control = Button_Gravar
            Select Case ex.Nome_Campo
                Case "Data"
                    Control_Erro = Data_Inicial
                    Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final da Repetição"
                    Control_Erro = Data_Final_Repeticao
                    Data_Final_Repeticao.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Raiz, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Control_Erro, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            ' Any other error is shown under the "Erro" title with no focus target, and
            ' e.Ocorreu_Erro stays True.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Raiz, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' The default close is always cancelled; this handler closes the view itself through
        ' Ocultar_Tela. If the user chooses to keep the changes, the early exit leaves the view
        ' open.
        e.Cancelar = True
        If Not _DC.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub
        ' Clears the controller's Repetir flag before the view goes away.
        Tela_Pai.Controlador_Compromissos.Repetir = False
        ' The callback raises Fechou_Tela_Compromisso once the hide finishes.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela_Compromisso(), False, Nothing)
    End Sub

#End Region

#Region "EVENTOS DO CONTROLE DA TELA" '====================================================================================================

    Private Sub UC_Compromissos_Edicao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The event is marked handled up front and reset in Case Else, so only F2 and Escape are
        ' consumed; other keys keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F2 'Gravar
                ' F2 saves only while the button is enabled, which the dirty checker ties to
                ' pending changes. Focusing the button first moves focus off the current editor,
                ' so a TextBox binding that updates on lost focus pushes its value before saving.
                If Button_Gravar.IsEnabled Then
                    Button_Gravar.Focus()
                    Button_Gravar.Gravar(False)
                End If
            Case Key.Escape 'Voltar
                Button_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Compromissos_Edicao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance, so the body runs only
        ' on the first Loaded even if the control is reloaded into the tree.
        Static Ja_Carregou As Boolean
        If Ja_Carregou Then Exit Sub
        Ja_Carregou = True
        ' Enables saving when both Assunto and Descricao have text, even before the dirty checker
        ' reports a change; the next DirtyChanged sets the button again.
        If Not TextBox_Assunto.Text = "" And Not TextBox_Descricao.Text = "" Then
            Button_Gravar.IsEnabled = True
        End If
        TextBox_Assunto.Focus()
    End Sub

#End Region

#Region "EVENTOS" '====================================================================================================

#End Region

#Region "GRADE DE FUNCIONÁRIOS PARA COPIA" '====================================================================================================

    Private Sub B_Adicionar_Func_Copia_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Func_Copia.Click
        ' An empty selection only shows a warning focused on the button; otherwise the whole
        ' SelectedItems collection goes to the controller.
        If ListBox_Lista_Funcionarios_Copia.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Selecione ao menos um funcionário para adicionar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Adicionar_Func_Copia, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        Tela_Pai.Controlador_Compromissos.Adicionar_Funcionarios_Copiar(ListBox_Lista_Funcionarios_Copia.SelectedItems)
    End Sub

    Private Sub B_Apagar_Func_Copia_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Func_Copia.Click
        ' Same guard for removal, reading the selection from the destination list.
        If ListBox_Lista_Funcionarios_Para_Copia.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Selecione ao menos um funcionário para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Func_Copia, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Tela_Pai.Controlador_Compromissos.Remover_Funcionarios_Copiar(ListBox_Lista_Funcionarios_Para_Copia.SelectedItems)
    End Sub

    Private Sub ListBox_Lista_Funcionarios_Copia_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles ListBox_Lista_Funcionarios_Copia.MouseDoubleClick
        ' Double-clicks outside a ListBoxItem (for example on empty list space) are ignored;
        ' otherwise the current selection is added, just like the add button.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) = False Then Exit Sub
        Tela_Pai.Controlador_Compromissos.Adicionar_Funcionarios_Copiar(ListBox_Lista_Funcionarios_Copia.SelectedItems)
    End Sub

#End Region

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' Deleting needs Excluir permission. The confirmation defaults to "Não", and its result is
        ' handled asynchronously in the Dialogo_Concluido handler.
        If Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Compromissos", Classe_Segurancas.Tipo_Funcao.Excluir, B_Apagar, "", True) = False Then Exit Sub
        Dim Dialogo_Apagar As New Dialogo(Tela_Raiz, Tela_em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)
        AddHandler Dialogo_Apagar.Dialogo_Concluido, Sub(d, args)
                                                         If d.Botao_Selecionado = "Não" Then
                                                             B_Apagar.Focus()
                                                             Exit Sub
                                                         End If
                                                         Try
                                                             Dim Nome_Compromisso = Tela_Pai.Controlador_Compromissos.Linha.Assunto
                                                             ' The row is deleted, then the controller's row
                                                             ' context is cleared, then the view closes. If the
                                                             ' delete throws, the later steps are skipped and the
                                                             ' view stays open with the error shown.
                                                             Tela_Pai.Controlador_Compromissos.Apagar_Linha()
                                                             Tela_Pai.Controlador_Compromissos.Limpa_Contexto_Linha()
                                                             Button_Voltar_Click()
                                                         Catch ex As Falha_Insercao
                                                             Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Button_Voltar, Nothing, "", TextAlignment.Center, False, True, False)

                                                         Catch ex As Falha_Exclusao
                                                             ' Falha_Exclusao supplies Mensagem_Geral instead of
                                                             ' Message.
                                                             Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                                                         Catch ex As Exception
                                                             Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                                                         End Try
                                                     End Sub
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _DC.Container = Me
        ' Starting after InitializeComponent makes the freshly built controls the baseline, so the
        ' save button starts disabled until a change.
        _DC.Start()
    End Sub

    Private Sub _DC_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DC.DirtyChanged
        ' Keeps the save button in step with the checker whenever its dirty state flips.
        Button_Gravar.IsEnabled = _DC.IsDirty
    End Sub
End Class
