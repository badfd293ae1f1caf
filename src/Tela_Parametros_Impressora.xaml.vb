' A docked screen for editing the fiscal printer parameter record. The constructor loads that
' record, or starts a new one, and makes the screen its own binding source. It also links a child
' control and a cash-register lookup to the record. A dirty checker over the screen enables OK
' only while something has changed. Saving checks the user's permission, writes the record and the
' general settings, restarts the checker and copies the TEF manager path into the environment. The
' TEF flag stored on Loaded is compared after saving to warn that a restart is needed, and closing
' with unsaved edits asks for confirmation.
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Excecao.Excecoes
Imports JaltaRioControls

Public Class Tela_Parametros_Impressora
    Inherits JaltaRioTela_Acoplavel

#Region "___ Variaveis ___"
    Public Property Controlador As New S9_Classes.Classe_Fiscal_Parametros_Fiscal
    Public Property Configuracoes As New S9_Utilitarios_Dados.Classe_Configuracoes_Gerais

#End Region

#Region "___ Database ___"
    ''' <summary>
    ''' The lookup lists cash registers with a positive code that belong to the current branch and
    ''' are not inactive. CInt(True) is -1 in VB, so -CInt(Inativo) is 0 only when Inativo is False.
    ''' </summary>
    Public WithEvents Detalhe_Caixa As New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Caixas)(Ambiente.Banco_Dados.Conexao_Shop9,
                                                                            "Codigo",
                                                                            "Nome",
                                                                            "Ordem",
                                                                            99999,
                                                                            Function(C) C.Codigo > 0 And
                                                                                        C.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem And
                                                                                        -CInt(C.Inativo) = 0,
                                                                            "",
                                                                            Nothing)


#End Region

#Region "___ Construtor ___"
    Public Sub New()
        'Necessario para inicializar os componentes.
        InitializeComponent()

        ' If no record exists for the fiscal environment's order, a new row is created, so
        ' Controlador.Linha has a row before the bindings and the lookup below read it.
        If Not Me.Controlador.Acha1(Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal) Then Me.Controlador.Nova_Linha()
        DataContext = Me

        'Defino a tela pai
        _Dados_Impressora = Slider_Menu.Retorna_UserControl(Of UC_Parametros_Impressora_Dados_Impressora)()
        _Dados_Impressora.Tela_Pai = Me

        'Inicializando os controladores
        Detalhe_Caixa.Valor_Salvar = Controlador.Linha.Caixa_ECF

        'Inicia o DirtyChecker
        _DChecker.Container = Tela_Em_Si
        ' The checker is started after the initial lookup value is assigned.
        _DChecker.Start()
    End Sub

    Private Sub B_Ok_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Ok.Valida_Gravacao
        Try
            ' If the user lacks change permission for this screen, setting Ocorreu_Erro stops the
            ' save before anything is written.
            If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                          "Parametros_Impressora",
                                                                          Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar, B_Ok, "", True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If


            Controlador.Gravar_Linha()

            'Salva e forca o carregamento das configs
            Configuracoes.Salvar_Configuracoes(True)
            ' Restarting and force-loading the checker after the save makes the saved values its
            ' new starting point.
            _DChecker.Start()
            _DChecker.Forcar_Carregar(True)

            Ambiente.Fiscal.TEF.Instancia.Caminho_Gerenciador = Configuracoes.CAMINHO_GERENCIADOR_TEF

            ' Valor_TEF holds the flag as it was when the screen loaded. For example, if it was
            ' False and is now True, the restart notice is shown.
            If Valor_TEF <> Controlador.Linha.Utilizo_TEF Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Algumas configurações somente terão efeito ao fechar e abrir o sistema novamente.",
                               Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Ok, Nothing, "",
                               System.Windows.TextAlignment.Center, False, True, False)
            End If

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            ' Only a missing "Caixa" field marks the register lookup with the error. The dialog
            ' hands focus to that lookup for every required-field error.
            If ex.Nome_Campo = "Caixa" Then _Dados_Impressora.Caixa_Busca.Mensagem_Erro = ex.Message()
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, _Dados_Impressora.Caixa_Busca, Nothing, "",
                           System.Windows.TextAlignment.Center, False, True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Ok, Nothing, "",
                           System.Windows.TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region

#Region "___ Eventos ___"
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    Private _Dados_Impressora As UC_Parametros_Impressora_Dados_Impressora
    Private Valor_TEF As Boolean

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Ok.IsEnabled = e.Dirty
    End Sub

    Private Sub Tela_Parametros_Impressora_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' F2 saves only when OK is enabled, Escape closes through the header, and any other key is
        ' passed on unhandled.
        e.Handled = True
        Select Case e.Key
            Case Global.System.Windows.Input.Key.F2
                If Me.B_Ok.IsEnabled Then
                    B_Ok.Gravar(False)
                End If
                Exit Select

            Case Global.System.Windows.Input.Key.Escape
                Cabecalho.Fechar()
                Exit Select
            Case Else
                e.Handled = False
                Exit Select
        End Select
    End Sub

    Private Sub Detalhe_Caixa_Valor_SalvarChanged() Handles Detalhe_Caixa.Valor_SalvarChanged
        ' This skips the write when the lookup already matches the row. When the value is Nothing,
        ' it is always written, which clears the register.
        If Detalhe_Caixa.Valor_Salvar IsNot Nothing AndAlso Detalhe_Caixa.Valor_Salvar = Controlador.Linha.Caixa_ECF Then Exit Sub

        Controlador.Linha.Caixa_ECF = Detalhe_Caixa.Valor_Salvar
    End Sub

    Private Sub Tela_Parametros_Impressora_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Guarda valor se utiliza TEF
        Valor_TEF = Controlador.Linha.Utilizo_TEF
    End Sub

    ''' <summary>
    ''' Declining the confirmation sets Cancelar, so the screen stays open with its edits.
    ''' </summary>
    Private Sub Cabecalho_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        'Tenta fechar form
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Ok, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then e.Cancelar = True
    End Sub

#End Region
End Class
