' Code-behind for a WPF panel that deletes e-mails matching chosen criteria (configuration, date
' range, employee), working through the parent screen's controller. The delete button checks
' corporate permission, then that at least one criterion is ticked, then the controller's
' validation, then asks the controller for a count before showing a Yes/No dialog. That dialog's
' completion event performs the deletion and refreshes the parent's search. The employee lookup
' opens a search screen whose selection is written into the filter controller's employee detail.
' Tela_Pai must be assigned before any handler runs, since every path goes through
' Tela_Pai.Controlador.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email
Imports S9_Email.Utilitarios
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados

Public Class Tela_Email_Manutencao_Apagar_Criterios


    ''' <summary>
    ''' Owning maintenance screen; nothing here checks it for Nothing, so it must be set before the
    ''' panel is used.
    ''' </summary>
    Private _Tela_Pai As EmailMaintenanceScreen
    Public Property Tela_Pai As EmailMaintenanceScreen
        Get
            Return _Tela_Pai
        End Get
        Set(value As EmailMaintenanceScreen)
            Me._Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Held WithEvents so that Dialogo_Concluido reaches the handler below; it is replaced each
    ''' time a new confirmation is built.
    ''' </summary>
    Private WithEvents _Dialogo_Apagar_Criterios As Dialogo

    ''' <summary>
    ''' Created again on each magnifier click and set back to Nothing after a non-null selection.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext,
                                                                      Funcionarios,
                                                                      Funcionarios,
                                                                      Classe_Funcionarios,
                                                                      Tela_Funcionarios)

#Region "Inicialização"
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Botões Gerais"
    ''' <summary>
    ''' Builds the search screen with three templates and "Nome", then opens it, passing the lookup
    ''' box's current text and the box itself to Abrir_Selecao.
    ''' </summary>
    Private Sub Funcionario_Criterios_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Funcionario_Criterios_Busca.Clicou_Lupa
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext,
                                                          Funcionarios,
                                                          Funcionarios,
                                                          Classe_Funcionarios,
                                                          Tela_Funcionarios)("Funcionários - Busca",
                                                                             {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                             "Estilo_Expander_Busca_Configuracoes",
                                                                             "Estilo_Borda_Externa_Configuracoes",
                                                                             "Nome",
                                                                             New Tela_Funcionarios_Busca_Filtro, , , , , , , , , , , , , New Classe_Funcionarios(False, False))

        ' OnTemplateAlterado dereferences _Pesquisa_Funcionarios, so it depends on this field
        ' still holding the open search.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, AddressOf OnTemplateAlterado

        _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Tela_Raiz,
                                              Me.Tela_Em_Si, Me.Apagar_Por_Data, Me.Funcionario_Criterios_Busca.Text, , Me.Funcionario_Criterios_Busca)
    End Sub

    ''' <summary>
    ''' Nothing happens when the dialog returns nothing; result 0 is the first button of {"Sim",
    ''' "Não"}, any other result only refocuses the back button; both are queued on the UI
    ''' dispatcher.
    ''' </summary>
    Private Async Sub _Dialogo_Apagar_Criterios_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Apagar_Criterios.Dialogo_Concluido
        If e.Voltou_Algo Then
            If e.Resultado_Dialogo = 0 Then
                Await Me.Dispatcher.InvokeAsync(AddressOf ConfirmarApagarEmails)
            Else
                Await Me.Dispatcher.InvokeAsync(AddressOf FocarBotaoVoltar)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A cancelled search, or one with no selected entity, leaves the criteria and the field
    ''' unchanged.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            Me._Pesquisa_Funcionarios = Nothing

            ' The three values are written while Desabilita_Buscas is True and it is reset to
            ' False afterwards: Ordem goes to Valor_Salvar, Codigo to Valor_Chave, Apelido to
            ' Valor_Detalhe.
            Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario_Criterios.Desabilita_Buscas = True

            Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario_Criterios.Valor_Salvar = Entidade_Selecionada.Ordem
            Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario_Criterios.Valor_Chave = Entidade_Selecionada.Codigo
            Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario_Criterios.Valor_Detalhe = Entidade_Selecionada.Apelido

            Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Funcionario_Criterios.Desabilita_Buscas = False
        End If
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and each failure shows a dialog and exits: corporate permission,
    ''' at least one criterion, controller validation, then the count.
    ''' </summary>
    Private Sub B_Apagar_Criterios_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Criterios.Click
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si,
                           "Apagar", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, , ,
                           , , , , Me.B_Apagar_Criterios)
            Exit Sub
        End If


        ' All three criterion flags False means there is nothing to filter on.
        If Tela_Pai.Controlador.Controlador_Filtro.Apagar_Por_Configuracao = False AndAlso
            Tela_Pai.Controlador.Controlador_Filtro.Apagar_Por_Data = False AndAlso
            Tela_Pai.Controlador.Controlador_Filtro.Apagar_Por_Funcionario = False Then

            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si,
                                       "Remover", "Selecione ao menos um critério para remover um e-mail.", , ,
                                       , , , , Me.B_Apagar_Criterios)
            Exit Sub
        End If


        ' Validation errors are mapped to a field by the exact Nome_Campo text; the field gets the
        ' error message and becomes the dialog's last argument, otherwise the back button is used.
        Try
            Tela_Pai.Controlador.Valida_Dados_Apagar_Criterios()
        Catch ex_Branco As Campo_Obrigatorio_Branco
            Dim objControl As Control = Me.B_Voltar_Criterios
            Select Case ex_Branco.Nome_Campo
                Case "Data Inicial"
                    objControl = Me.Data_De
                    Me.Data_De.Mensagem_Erro = ex_Branco.Message
                Case "Data Final"
                    objControl = Me.Data_Ate
                    Me.Data_Ate.Mensagem_Erro = ex_Branco.Message
                Case "Funcionário"
                    objControl = Me.Funcionario_Criterios_Busca
                    Me.Funcionario_Criterios_Busca.Mensagem_Erro = ex_Branco.Message
                Case "Configuração"
                    objControl = Me.Combo_Configuracao_Criterios
                    Me.Combo_Configuracao_Criterios.Mensagem_Erro = ex_Branco.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si,
                                       "Atenção", ex_Branco.Message, , ,
                                       , , , , objControl)
            Exit Sub
        Catch ex_Incorreto As Campo_Incorreto
            Dim objControl As Control = Me.B_Voltar_Criterios
            Select Case ex_Incorreto.Nome_Campo
                Case "Data Inicial"
                    objControl = Me.Data_De
                    Me.Data_De.Mensagem_Erro = ex_Incorreto.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si,
                                       "Atenção", ex_Incorreto.Message, , ,
                                       , , , , objControl)
            Exit Sub
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si,
                                       "Atenção", ex.Message, , ,
                                       , , , , Me.B_Voltar_Criterios)
            Exit Sub
        End Try

        ' Counted before deleting so the user sees how many e-mails the criteria will remove.
        Dim Quantidade_Emails_Remover = Tela_Pai.Controlador.Quantidade_Emails_Apagar_Criterios

        If Quantidade_Emails_Remover > 0 Then
            Dim Mensagem_Apagar As String = ""


            ' Picks singular or plural wording: a count of 1 gives the singular text, a count of 5
            ' gives "Serão removidos 5 e-mails. Deseja realmente continuar?".
            If Quantidade_Emails_Remover = 1 Then
                Mensagem_Apagar = "Será removido 1 e-mail Deseja realmente continuar?"
            Else
                Mensagem_Apagar = "Serão removidos " & Quantidade_Emails_Remover & " e-mails. Deseja realmente continuar?"
            End If

            ' Stored in the WithEvents field so the Sim/Não answer comes back through
            ' _Dialogo_Apagar_Criterios_Dialogo_Concluido, where the deletion actually happens.
            _Dialogo_Apagar_Criterios = New Dialogo(Tela_Raiz, Me.Tela_Em_Si,
                                                     "Atenção",
                                                     Mensagem_Apagar,
                                                     {"Sim", "Não"},
                                                     {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                     , "Não", , , Me.B_Voltar_Criterios)
        Else
            ' A count of zero or less only informs the user; no confirmation is built.
            Dialogo.Exibir(Tela_Raiz, Me.Tela_Em_Si,
                                   "Atenção",
                                   "Não foram encontrados e-mails com os critérios informados.",
                                   , ,
                                   , , , , Me.B_Voltar_Criterios)
        End If

    End Sub

    ''' <summary>
    ''' Hides the panel and, through the callback, moves focus to the parent's search button.
    ''' </summary>
    Private Sub B_Voltar_Criterios_Click() Handles B_Voltar_Criterios.Click
        Ocultar_Tela(Me, , , , AddressOf FocarBuscarTelaPai)
    End Sub

    ''' <summary>
    ''' Ticking or unticking a criterion clears the error left on its field by an earlier
    ''' validation.
    ''' </summary>
    Private Sub Apagar_Por_Configuracao_Click(sender As Object, e As RoutedEventArgs) Handles Apagar_Por_Configuracao.Click
        Me.Combo_Configuracao_Criterios.Mensagem_Erro = ""
    End Sub

    Private Sub Apagar_Por_Data_Click(sender As Object, e As RoutedEventArgs) Handles Apagar_Por_Data.Click
        Me.Data_De.Mensagem_Erro = ""
        Me.Data_Ate.Mensagem_Erro = ""
    End Sub

    Private Sub Apagar_Por_Funcionario_Click(sender As Object, e As RoutedEventArgs) Handles Apagar_Por_Funcionario.Click
        Me.Funcionario_Criterios_Busca.Mensagem_Erro = ""
    End Sub

    ''' <summary>
    ''' Escape is always marked handled, even when the back button is disabled and nothing runs;
    ''' every other key is passed on.
    ''' </summary>
    Private Sub Tela_Email_Manutencao_Apagar_Criterios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                If B_Voltar_Criterios.IsEnabled Then
                    B_Voltar_Criterios_Click
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Photo search is on only for the "Busca_Completa_Funcionarios" template and off for the two
    ''' lighter ones.
    ''' </summary>
    Private Sub OnTemplateAlterado(send As Object, Nome_Template As String)
        _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
    End Sub

    ''' <summary>
    ''' Deletes through the controller, then runs Pesquisar(True) so the parent's list no longer
    ''' shows the removed e-mails.
    ''' </summary>
    Private Sub ConfirmarApagarEmails()
        Tela_Pai.Controlador.Apagar_Emails_Por_Criterio()

        ' Atualiza os E-mails
        Tela_Pai.Controlador.Pesquisar(True)
    End Sub

    Private Sub FocarBotaoVoltar()
        Me.B_Voltar_Criterios.Focus()
    End Sub

    Private Sub FocarBuscarTelaPai()
        Tela_Pai.B_Buscar.Focus()
    End Sub
#End Region
End Class
