Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Essa é a tela que é usada para lançar promoção
''' </summary>
Partial Public Class Tela_ProdServ_Lancar_Promocao
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Variaveis Internas"

    ''' <summary>
    ''' Log origin used by Grava_Log and the F1 help. It can be replaced through Tela_Enum.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.ProdutoServico_LancarPromocoes
    Private WithEvents _Controlador As Classe_ProdServ_Lancar_Promocoes
    Private WithEvents _Dialogo_Lancar As S9_Funcoes.Dialogo


    Private _Espera_Circular As S9_Funcoes.Espera_Circular
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Propriedade que representa qual o tipo da tela no Log
    ''' </summary>
    ''' <value>Tipo da tela no Log</value>
    ''' <returns>Tipo da tela no Log</returns>
    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return Me._Tela_Enum
        End Get
        Set(value As S9_Ambiente.Enumerador.Tela_Origem_Logs)
            Me._Tela_Enum = value
        End Set
    End Property

    ''' <summary>
    ''' Propriedade que chama o User Control da Promoção.
    ''' </summary>
    Public ReadOnly Property UC_Promocao() As UC_Promo_Promocao
        Get
            Return User_Promocao
        End Get
    End Property

    ''' <summary>
    ''' Propriedade que chama o User Control das Seleções
    ''' </summary>
    Public ReadOnly Property UC_Selecoes() As UC_Promo_Selecoes
        Get
            Return User_Selecoes
        End Get
    End Property

    ''' <summary>
    ''' Chama o controlador e atribuir a classe de Produto Serviçao Lançar promoções
    ''' </summary>
    ''' <value>Controlador</value>
    ''' <returns>Controlador</returns>
    Public ReadOnly Property Controlador() As Classe_ProdServ_Lancar_Promocoes
        Get
            ' Created on first access. The constructor's DataContext assignment is normally that
            ' first access, so the bindings and the handlers share one instance.
            If Me._Controlador Is Nothing Then
                Me._Controlador = New Classe_ProdServ_Lancar_Promocoes
            End If

            Return Me._Controlador
        End Get
    End Property
#End Region

#Region "Metodos"

    ''' <summary>
    ''' ÚS: INICIO - INSTANCIA O CONTROLADOR
    ''' Instaciar a Classe ProdServ criando o DataContext do update da tela.
    ''' </summary>
    Public Sub New()
        ' Esta chamada é requerida pelo Editor de Telas .NET.
        Me.InitializeComponent()

        ' Instancia o Controlador e o seu DataContext.
        Me.DataContext = Controlador

    End Sub

    ''' <summary>
    ''' Evento de click do botão Gravar que pede a confirmação do lançamento.
    ''' </summary>
    ''' <param name="sender">Objeto que executou o evento</param>
    ''' <param name="e">Informações do evento</param>
    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        ' Needs Alterar rights on "Lancar_Promocoes". Without them the handler exits before any
        ' confirmation dialog is created.
        If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Lancar_Promocoes", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar, Me.B_Gravar, "", True) = False Then Exit Sub

        ' Once the dialog closes, focus returns to the first field of whichever tab is open. It
        ' falls back to B_Gravar when neither tab is selected.
        Dim Focar As Object = B_Gravar
        If Me.Aba_Promocao.IsSelected Then
            Focar = UC_Promocao.Tabela_Preco
        ElseIf Me.Aba_Selecoes.IsSelected Then
            Focar = UC_Selecoes.Classe
        End If

        ' The answer comes back in _Dialogo_Lancar_Dialogo_Concluido. Because the field is
        ' WithEvents, assigning it moves that handler onto this new dialog. "Não" is the default
        ' button, so a confirmation needs a deliberate choice.
        Me._Dialogo_Lancar = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_em_Si, "Lançar Promoções", "Deseja realmente lançar a promoção para esse(s) " & Controlador.Lista_Promocao.Count & " item(ns)?", New String() {"Sim", "Não"}, (New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}), False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Focar, False, "", True, False)
    End Sub

    Private Sub B_Ajuda_Lancar_Promo_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Lancar_Promo.MouseUp
        ' Static keeps this reference across clicks, so only one help popup is open at a time. A
        ' new one is created only after the previous one is closed.
        Static Ajuda As Ajuda_Lancar_Promo

        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda = New Ajuda_Lancar_Promo
            Ajuda.Mostrar(Me, B_Ajuda_Lancar_Promo, Nothing)
        End If

    End Sub
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Evento que verifica se o lançamento foi confirmado
    ''' </summary>
    Private Sub _Dialogo_Lancar_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Lancar.Dialogo_Concluido

        ' Only "Não" cancels. Any other button proceeds to the launch.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Lancar_Promocoes()
    End Sub

    Private Sub _Controlador_Terminou_Calcular_Promocoes(Mensagem_Erro As String) Handles _Controlador.Terminou_Calcular_Promocoes

        ' The spinner field is cleared after hiding, so the next operation creates a fresh
        ' instance.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular, 200, 0, True, Sub()
                                                                                    End Sub, False, Nothing)
        Me._Espera_Circular = Nothing
        B_Gravar.Focus()

    End Sub

    ''' <summary>
    ''' Evento que verifica quando o processo de lançamento de promoção é concluído
    ''' </summary>
    ''' <param name="Qtde">Quantidade de registros atualizados</param>
    ''' <param name="Mensagem_Exception">Mensagem que será exibida caso der algum erro</param>
    Private Sub _Controlador_Terminou_Lancar_Promocoes(Qtde As Integer, Mensagem_Exception As String) Handles _Controlador.Terminou_Lancar_Promocoes

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular, 200, 0, True, Sub()
                                                                                    End Sub, False, Nothing)
        If Not String.IsNullOrEmpty(Mensagem_Exception) Then
            Me._Espera_Circular = Nothing
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Mensagem_Exception, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        ' The detail records how many rows the controller reported as updated.
        If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
            Grava_Log("Lançou promoções - Ordem Tabela " & Controlador.Controlador_Filtro.Ordem_Tabela, Funcoes_Util_Dados.Tipo_Log.Editar, "Registro(s) alterado(s): " & Qtde)
        End If
        Me._Espera_Circular = Nothing

    End Sub

    ''' <summary>
    ''' Evento de click do botão novo cria uma nova promoção
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click

        ' An enabled B_Gravar is treated as a sign of unsaved changes. When it is disabled, a new
        ' promotion starts without asking.
        If Me.B_Gravar.IsEnabled AndAlso Me.Pergunta_Deseja_Cancelar_Alteracoes() = False Then Exit Sub

        Controlador.Nova_Promocao()

        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        ' Index 0 is the "Promoção" tab, which holds Tabela_Preco, focused next.
        Me.Slider_Menu.SelectedIndex = 0

        Me.UC_Promocao.Tabela_Preco.Focus()



    End Sub

    ''' <summary>
    ''' ÚS: TECLADO - INICIO
    ''' Evento que verifica quais os botoes que estão na tela e qual a aplicação deles.
    ''' </summary>
    ''' <param name="sender">Objeto que executou o evento</param>
    ''' <param name="e">Informações sobre a tecla pressionada</param>
    Private Sub Tela_ProdServ_Lancar_Promocao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front. Case Else clears the flag so keys not listed here
        ' keep routing.
        e.Handled = True

        Select Case e.Key
            'ÚS: BOTÕES DE CONTROLE - INICIO
            Case Key.F1
                ' Abre a ajuda do Sistema.
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F2
                ' Botao Gravar - Lança as promoções.
                If Me.B_Gravar.IsEnabled Then
                    If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Lancar_Promocoes", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar, Me.B_Gravar, "", True) = False Then Exit Sub
                    Me.B_Gravar.Focus()
                    ' This path always returns focus to Tabela_Preco, whichever tab is open.
                    Me._Dialogo_Lancar = New S9_Funcoes.Dialogo(Tela_Raiz, Tela_em_Si, "Lançar Promoções", "Deseja lançar promoções para esse(s) " & Controlador.Lista_Promocao.Count & " produto(s)?", New String() {"Sim", "Não"}, (New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}), False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.UC_Promocao.Tabela_Preco, False, "", True, False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then
                    ' Botão Novo - Cria uma nova promoção.
                    Me.B_Novo_Click()
                End If
            Case Key.Escape
                ' Closing goes through Fechar, which raises Antes_Fechar. That handler can still
                ' cancel the close.
                Botoes_Controle_Tela.Fechar()
            'ÚS: BOTÕES DE CONTROLE - FIM
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ' With B_Gravar disabled there is nothing to lose, so the close proceeds without a prompt.
        If Me.B_Gravar.IsEnabled = False Then Exit Sub

        ' Answering "Não" to the discard question cancels the close.
        e.Cancelar = Not Me.Pergunta_Deseja_Cancelar_Alteracoes()
    End Sub

    ''' <summary>
    ''' Focar no controle de promoção ao abrir a tela.
    ''' </summary>
    ''' <param name="sender">Objeto que executou o evento</param>
    ''' <param name="e">Informações do evento</param>
    Private Sub Tela_ProdServ_Lancar_Promocao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the screen is re-attached to the visual tree. The static flag
        ' keeps the initial focus from being set more than once.
        Static Setou_Foco As Boolean = False

        If Setou_Foco Then Exit Sub
        Setou_Foco = True

        Me.Setar_Foco()
    End Sub

#End Region

#Region "Rotinas"

    Private Sub Setar_Foco()

        'Monta o foco na tela

        'Verifica o modo de visualização.
        If Ambiente.Seguranca.Habilita_Corporate Then

            Me.UC_Promocao.Tabela_Preco.Focus()

        Else

            Me.B_Novo.Focus()

        End If


    End Sub

    Private Function Pergunta_Deseja_Cancelar_Alteracoes() As Boolean

        'Verifica se a pessoa deseja sair
        If S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", Me.B_Novo, New String() {"Sim", "Não"}, (New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}), False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno) = "Não" Then
            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' Chama a rotina de lançar promoções. CHAMA == S9_Classe_ProdServ_Lancar_Promocoes
    ''' </summary>
    Public Sub Lancar_Promocoes()

        ' A filter refused since Calcular (a date or the table cleared) is shown under its box by Calcular_Promocoes,
        ' which refuses it before the spinner and before calculating anything; nothing is launched.
        Try
            Me.Controlador.Validar_Campos_Filtros()
        Catch ex As Exception
            Calcular_Promocoes()
            Exit Sub
        End Try

        ' The spinner is shown before the controller call. The Terminou_Lancar_Promocoes handler
        ' hides it and clears the field.
        Me._Espera_Circular = New S9_Funcoes.Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Circular, Tela_Raiz, Tela_em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

        Controlador.Lancar_Promocoes()

    End Sub

    Public Sub Calcular_Promocoes()

        Dim UC_Focar As Object = Me.B_Gravar
        Dim Mensagem_Erro As String = ""
        Dim Aba_Selecionada As JaltaRioControls.JaltaRioSliderItem = Nothing

        Try

            ' Validation runs before the spinner exists. When a field is rejected, no spinner is
            ' shown and the catch blocks below do not need to hide one.
            Me.Controlador.Validar_Campos_Filtros()

            Me._Espera_Circular = New S9_Funcoes.Espera_Circular
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._Espera_Circular, Tela_Raiz, Tela_em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

            Controlador.Calcular_Promocoes()

            ' The branch log is written only when the current branch has Gravar_Log set. The
            ' module log below is always written.
            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
                Grava_Log("Calculou promoções - Ordem Tabela " & Controlador.Controlador_Filtro.Ordem_Tabela, Funcoes_Util_Dados.Tipo_Log.Calcular)
            End If
            '' Log
            Dim texto_log = "Calculou promoções - Ordem Tabela " & Controlador.Controlador_Filtro.Ordem_Tabela
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Produtos_e_Servicos, S9_Classe_Dados.Util.Log.Enum.Telas.Produtos_e_Servicos_Lancar_Promocoes, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Calcular, texto_log)

            ' On success this leaves the method before the shared "Atenção" dialog. That dialog is
            ' reached only through one of the catch blocks.
            Exit Sub

        Catch ex As Campo_Obrigatorio_Branco

            ' A field name not listed here leaves the tab unchanged and the focus on B_Gravar, but
            ' the message is still shown.
            Select Case ex.Nome_Campo
                Case "Tabela de Preços"
                    Me.UC_Promocao.Tabela_Preco.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                    Aba_Selecionada = Me.Aba_Promocao
                    UC_Focar = Me.UC_Promocao.Tabela_Preco
                Case "Data Inicial"
                    Me.UC_Promocao.Data_Inicial.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                    Aba_Selecionada = Me.Aba_Promocao
                    UC_Focar = Me.UC_Promocao.Data_Inicial
                Case "Data Final"
                    Me.UC_Promocao.Data_Final.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                    Aba_Selecionada = Me.Aba_Promocao
                    UC_Focar = Me.UC_Promocao.Data_Final
            End Select

        Catch ex As Campo_Incorreto

            Select Case ex.Nome_Campo
                ' An invalid date range is reported on both date fields as a warning rather than
                ' an error. Focus goes to the final date.
                Case "Datas Inválidas"
                    Me.UC_Promocao.Data_Final.Mensagem_Atencao = ex.Message
                    Me.UC_Promocao.Data_Inicial.Mensagem_Atencao = ex.Message
                    Mensagem_Erro = ex.Message
                    Aba_Selecionada = Me.Aba_Promocao
                    UC_Focar = Me.UC_Promocao.Data_Final
                Case "Tabela de Preços"
                    Me.UC_Promocao.Tabela_Preco.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                    Aba_Selecionada = Me.Aba_Promocao
                    UC_Focar = Me.UC_Promocao.Tabela_Preco
                Case "Data Inicial"
                    Me.UC_Promocao.Data_Inicial.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                    Aba_Selecionada = Me.Aba_Promocao
                    UC_Focar = Me.UC_Promocao.Data_Inicial
                Case "Data Final"
                    Me.UC_Promocao.Data_Final.Mensagem_Erro = ex.Message
                    Mensagem_Erro = ex.Message
                    Aba_Selecionada = Me.Aba_Promocao
                    UC_Focar = Me.UC_Promocao.Data_Final
            End Select

        Catch ex As Exception
            ' Any other failure shows only its message. No tab is switched and focus returns to
            ' B_Gravar.
            Mensagem_Erro = ex.Message
        End Try

        If Aba_Selecionada IsNot Nothing Then
            Aba_Selecionada.IsSelected = True
        End If

        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, UC_Focar, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

#End Region

#Region "Log"
    ''' <summary>
    ''' ÚS: LOG DE SISTEMA - INICIO
    ''' Grava o Log da tela para a filial atual.
    ''' </summary>
    ''' <param name="Descricao">Serve para ver onde o usuário clicou na tela</param>
    ''' <remarks>Para consultar o tipo do Log olhar na classe Enumerador, pois os módulos estão listados lá</remarks>
    Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log, Optional Detalhe As String = "")

        ' Every entry is logged at Info level for the current branch, with the numeric fields
        ' fixed at zero.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Produtos_e_servicos, Me.Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Info, Descricao, 0, 0.0, Detalhe, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub
#End Region

End Class
