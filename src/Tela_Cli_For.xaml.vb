Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Cli_For.xaml
''' </summary>
Partial Public Class Tela_Cli_For
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "Propriedades locais"

    ' Controladores

    'Menu

    'Verificar os Icones de verificar datas de Cadastro e Ultima Compra no SPC SRS

    ' Usado para exibir o Async da Grid de Contatos Efetudos

    ' Controles Auxiliares

    ' Flag para encerrar Background Workers

    ' Flag para Tipo Cliente Padrao

#End Region

#Region "Controles"

#End Region

#Region "Inicialização do DirtyChecker e Animações"

    Public Sub Coloca_Icones_Dt_Cadastro()

        Dim Animar As New S9_Funcoes.Animacoes()

        Animar.Exibir(Me.Icone_Data_Cadastro)

    End Sub

    Public Sub Retira_Icones_Dt_Cadastro()

        Dim Animar As New S9_Funcoes.Animacoes()

        Animar.Ocultar(Me.Icone_Data_Cadastro)

    End Sub

    ''' <summary>
    ''' These flags block Editar and the searches while set, so this must run once background
    ''' searches end or are abandoned.
    ''' </summary>
    Public Sub Zera_Async()

        Me._Rodando_Acha_Contato = False
        Me._Rodando_Acha_Efetuado = False
        Me._Rodando_Acha_Foto = False
        Me._Rodando_Acha_Mala = False

    End Sub

    ''' <summary>
    ''' This only enables tabs and never disables them. Aba_Vendedores is enabled whatever the
    ''' configuration says.
    ''' </summary>
    Private Sub Libera_Abas_Obrigatorias()

        If Me._Controlador_Cli_For.Configuracao.OBRIGATORIO_ENDERECO_ENTREGA = True Then

            Me.Aba_Entrega.IsEnabled = True

        End If

        If Me._Controlador_Cli_For.Configuracao.OBRIGATORIO_CLASSE_CLIENTE = True Then

            Me.Aba_Adicionais.IsEnabled = True

        End If

        Me.Aba_Vendedores.IsEnabled = True

    End Sub

    Public Sub Libera_Menu()

        Me.Slider_Menu.Habilita_Desabilita_Items(True)

    End Sub

    Public Async Sub Acha_Foto()

        'Roda Sincrona
        Me.Localizar_Foto(Me._Controlador_Cli_For.Linha.Ordem)

    End Sub

#End Region

#Region "Guardar e Restaurar Dados"

    ''' <summary>
    ''' Guarda_Dados_Persistentes and Retorna_Dados_Persistentes go through the same five
    ''' sub-screens. Add or remove a sub-screen in both.
    ''' </summary>
    Public Sub Guarda_Dados_Persistentes()

        Me._UC_Cadastrais.Guarda_Dados_Persistentes()
        Me._UC_Adicionais.Guarda_Dados_Persistentes()
        Me._UC_Mala_Direta.Guarda_Dados_Persistentes()
        Me._UC_Cobranca.Guarda_Dados_Persistentes()
        Me._UC_Saidas.Guarda_Dados_Persistentes()

    End Sub

    Public Sub Retorna_Dados_Persistentes()

        Me._UC_Cadastrais.Retorna_Dados_Persistentes()
        Me._UC_Adicionais.Retorna_Dados_Persistentes()
        Me._UC_Mala_Direta.Retorna_Dados_Persistentes()
        Me._UC_Cobranca.Retorna_Dados_Persistentes()
        Me._UC_Saidas.Retorna_Dados_Persistentes()

    End Sub

#End Region

#Region "Adicionar Contato"

    Public Sub Chama_Adicionar_Editar_Contato(Optional ByVal Ordem_Contato As Integer = 0)

        'Localiza ou Padrao (Incluir)
        If Ordem_Contato = 0 Then
            ' Ordem_Contato 0 means a new contact tied to the current record's Ordem. Any other
            ' value loads the existing contact with that Ordem.
            Me._Controlador_Cli_For.Controlador_Contatos.Nova_Linha(Me._Controlador_Cli_For.Linha.Ordem)
        Else
            Me._Controlador_Cli_For.Controlador_Contatos.Acha1(Function(A) A.Ordem = Ordem_Contato)
        End If

        ' The dirty checker is forced to reload before the contact overlay opens.
        Me.DChecker.Forcar_Carregar()

        Me._Cli_For_Contato = New NewContactControl(Me._Controlador_Cli_For, False, False, Me)

        'Exibir a tela de Contato sem Animação
        Call Modulo_Animacoes.Exibir_Tela(Me._Cli_For_Contato,
                                          Me.Tela_Raiz,
                                          Me.Tela_Em_Si,
                                          True,
                                          300,
                                          0,
                                          True,
                                          AddressOf Me.FocusContatoNome,
                                          Nothing,
                                          True)

        ' Capturar um evento corretamente
        AddHandler Me._Cli_For_Contato.Fechou_Tela, AddressOf Me.FocusAdicionarContato

    End Sub

    Public Sub Chama_Adicionar_Editar_Contato_Efetuado(Optional ByVal Ordem_Contato As Integer = 0)

        'Localiza ou Padrao (Incluir)
        If Ordem_Contato = 0 Then
            ' Ordem_Contato 0 starts a new logged call for the current record. Any other value
            ' looks up that call.
            Me._Controlador_Cli_For.Controlador_Efetuados.Nova_Linha(Me._Controlador_Cli_For.Linha.Ordem)
        Else
            Me._Controlador_Cli_For.Controlador_Efetuados.Acha1(Ordem_Contato)
        End If

        Me.DChecker.Forcar_Carregar()

        Me._Cli_For_Efetuado = New NovoContatoEfetuadoControl(Me,
                                                              Me._Controlador_Cli_For)

        'Exibir a tela de Contato Efetuado sem Animação
        Call Modulo_Animacoes.Exibir_Tela(Me._Cli_For_Efetuado,
                                          Me.Tela_Raiz,
                                          Me.Tela_Em_Si,
                                          True,
                                          300,
                                          50,
                                          True,
                                          Nothing,
                                          Nothing,
                                          True)

    End Sub

    Public Sub Remove_Novo_Contato_Efetuado()

        Call Modulo_Animacoes.Ocultar_Tela(Me._Cli_For_Efetuado,
                                           300,
                                           0,
                                           True,
                                           AddressOf Me.MoveFocusNextAfterFoto,
                                           False,
                                           Nothing)

    End Sub

#End Region

#Region "Acha Efetuados"

    Private Sub Acha_Efetuados()

        'Exibe espera na pesquisar.
        If IsNothing(Me._Espera_Contato_Efetuado) = False Then Return
        Me._Espera_Contato_Efetuado = New Espera_Circular() With {.Focusable = False, .IsTabStop = False}

        Call Modulo_Animacoes.Exibir_Tela(Me._Espera_Contato_Efetuado,
                                          Me._UC_Efetuados.Grid_Conteudo,
                                          Nothing,
                                          False,
                                          300,
                                          50,
                                          , , , True)

        Call Me._Controlador_Cli_For.Controlador_Efetuados.Pesquisar(Me._Controlador_Cli_For.Linha.Ordem)

        Call Modulo_Animacoes.Ocultar_Tela(Me._Espera_Contato_Efetuado,
                                           300,
                                           0,
                                           True,
                                           AddressOf Me.FinishAchaContatoEfetuado,
                                           False,
                                           Nothing)

    End Sub

    ''' <summary>
    ''' The result is True if any of the four search flags is set. Zera_Async is where all four are
    ''' cleared together.
    ''' </summary>
    Private Function Verifica_Qualquer_Async() As Boolean

        Return _Rodando_Acha_Contato Or
            _Rodando_Acha_Efetuado Or
            _Rodando_Acha_Foto Or
            _Rodando_Acha_Mala

    End Function

#End Region

#Region "Configuracoes"

    Public Sub Remove_Tela_Configurar()

        ' The change notice for Configuracao is sent before the overlay hides, so bindings pick up
        ' new settings while it closes.
        Me.Controlador_Cli_For.Envia_Propriedade_Alterada("Configuracao")

        Call Modulo_Animacoes.Ocultar_Tela(Me._Tela_Configura,
                                           300,
                                           0,
                                           True,
                                           AddressOf Me.MoveFocusNextAfterContato,
                                           False,
                                           Nothing)

    End Sub

#End Region

#Region "Animacoes do Menu de Status Cadastro"

    Public Sub Desce_Bloqueado()

        Dim Storyboard_Desce As New Storyboard
        ' The key must match a resource on this control. FindResource throws when the key is
        ' missing, and the Storyboard created on the line above is replaced unused.
        Storyboard_Desce = Me.FindResource("Desce_Bloqueado")
        Storyboard_Desce.Begin()

    End Sub

    Public Sub Sobe_Bloqueado()

        Dim Storyboard_Sobe As New Storyboard
        Storyboard_Sobe = Me.FindResource("Sobe_Bloqueado")
        Storyboard_Sobe.Begin()

    End Sub

    Public Sub Desce_Inativo()

        Dim Storyboard_Desce As New Storyboard
        Storyboard_Desce = Me.FindResource("Desce_Inativo")
        Storyboard_Desce.Begin()

    End Sub

    Public Sub Sobe_Inativo()

        Dim Storyboard_Sobe As New Storyboard
        Storyboard_Sobe = Me.FindResource("Sobe_Inativo")
        Storyboard_Sobe.Begin()

    End Sub

    Public Sub Desce_Reg_Normal()

        Dim Storyboard_Desce As New Storyboard
        Storyboard_Desce = Me.FindResource("Desce_Reg_Normal")
        Storyboard_Desce.Begin()

    End Sub

    Public Sub Sobe_Reg_Normal()

        Dim Storyboard_Sobe As New Storyboard
        Storyboard_Sobe = Me.FindResource("Sobe_Reg_Normal")
        Storyboard_Sobe.Begin()

    End Sub

    Public Sub Desce_Simples_Nac()

        Dim Storyboard_Desce As New Storyboard
        Storyboard_Desce = Me.FindResource("Desce_Simples_Nac")
        Storyboard_Desce.Begin()

    End Sub

    Public Sub Sobe_Simples_Nac()

        Dim Storyboard_Sobe As New Storyboard
        Storyboard_Sobe = Me.FindResource("Sobe_Simples_Nac")
        Storyboard_Sobe.Begin()

    End Sub

    Public Sub Desce_SPC()

        Dim Storyboard_Desce As New Storyboard
        Storyboard_Desce = Me.FindResource("Desce_SPC")
        Storyboard_Desce.Begin()

    End Sub

    Public Sub Sobe_SPC()

        Dim Storyboard_Sobe As New Storyboard
        Storyboard_Sobe = Me.FindResource("Sobe_SPC")
        Storyboard_Sobe.Begin()

    End Sub

    Public Sub Sobe_Aguardando_Analise()

        Dim Storyboard_Desce As New Storyboard
        Storyboard_Desce = Me.FindResource("Sobe_Aguardando_Analise")
        Storyboard_Desce.Begin()

    End Sub

    Public Sub Desce_Aguardando_Analise()

        Dim Storyboard_Sobe As New Storyboard
        Storyboard_Sobe = Me.FindResource("Desce_Aguardando_Analise")
        Storyboard_Sobe.Begin()

    End Sub

#End Region

#Region "TxEvents UC_Cli_For_Foto"

    Private Sub Grava_Foto(Imagem As String)

        Me._Controlador_Cli_For.Gravar_Foto(Imagem)

        ' The header shows the value stored in Controlador_Fotos after saving, not the Imagem
        ' argument. It must be valid Base64, otherwise FromBase64String throws.
        Dim Imagem_Base64 As Byte() = Convert.FromBase64String(Me._Controlador_Cli_For.Controlador_Fotos.Linha.Foto)
        Me.Foto_Cabecalho.Imagem = New System.Windows.Media.ImageSourceConverter().ConvertFrom(Imagem_Base64)

        'Oculta a foto padrão
        Me.Foto_Padrao.Visibility = Visibility.Collapsed

    End Sub

#End Region

#Region "Acha Contatos"

    Private Async Sub Acha_Contatos(Optional Sincrono As Boolean = False)


        ' Only the asynchronous path checks for duplicate searches. Sincrono True runs
        ' Acha_Contato even while another search is active.
        If Sincrono = False Then

            'Roda da Forma Assincrona

            'Evitar chamadas em duplicidade
            If Me.Verifica_Qualquer_Async = True Then Exit Sub

            Dim Acha_Contato_Delegate As System.Action
            Acha_Contato_Delegate = AddressOf Me.Acha_Contato
            Await JaltaRio_Funcoes.Modulo_Principal.Chama_Funcao_Assync(Acha_Contato_Delegate)


        Else

            'Roda da Forma Sincrona
            Call Me.Acha_Contato()

        End If

    End Sub

#End Region

    ''' <summary>Lists the contacts of the current row again.</summary>
    Private Sub Acha_Contato()
        Me._Controlador_Cli_For.Acha_Contatos(True)
    End Sub

    ''' <summary>Reads the photo of the register Ordem.</summary>
    Private Sub Localizar_Foto(Ordem As Integer)
        Me._Controlador_Cli_For.Controlador_Fotos.Acha_Foto_CliFor(Ordem)
    End Sub

    ''' <summary>Reads what belongs to the row just found (contacts made, photo) for its Ordem.</summary>
    Private Sub Cli_For_Sincronizar_Dados_Secundarios()
        If Me._Controlador_Cli_For.Linha Is Nothing Then Exit Sub
        Me._Controlador_Cli_For.Controlador_Efetuados.Pesquisar(Me._Controlador_Cli_For.Linha.Ordem, True)
        Me.Localizar_Foto(Me._Controlador_Cli_For.Linha.Ordem)
    End Sub

    ''' <summary>The menu of the register opens once a saved row is shown.</summary>
    Private Sub Carrega_Menus()
        If Me._Controlador_Cli_For.Linha IsNot Nothing AndAlso Me._Controlador_Cli_For.Linha.Ordem > 0 Then Me.Libera_Menu()
    End Sub

    ''' <summary>The documents screen closed: focus comes back to the register.</summary>
    Private Sub Fechou_TelaDocumentos()
        Me.B_Novo.Focus()
    End Sub

#Region "Acha Mala"

    ''' <summary>Lists the mailing groups of the current row again.</summary>
    Private Sub Acha_Mala()
        Me._Controlador_Cli_For.Acha_Mala_Direta(True)
    End Sub

    Private Async Sub Acha_Mala_Direta()

        'Evitar chamadas em duplicidade
        If Me.Verifica_Qualquer_Async = True Then Exit Sub

        'Roda da Forma Assincrona
        Dim Acha_Mala_Delegate As Assinatura_Funcao
        Acha_Mala_Delegate = AddressOf Me.Acha_Mala
        Await Chama_Funcao_Assync(Acha_Mala_Delegate)

    End Sub

#End Region

#Region "Apagar Foto"


    Private Sub Botao_Apagar_Foto_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Apagar_Foto.Click

        'Se não é Corporate sai da rotina
        If Not Ambiente.Seguranca.Habilita_Corporate Then

            Dialogo.Exibir(Me.Tela_Raiz,
                           Me.Tela_Em_Si,
                           "Atenção",
                           Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                           , ,
                           , ,
                           Tamanhos_Dialogo_Modal.Normal,
                           ,
                           Me.B_Novo)

            Exit Sub

        End If

        'Se não existe foto sai da rotina
        If String.IsNullOrEmpty(Me._Controlador_Cli_For.Controlador_Fotos.Linha.Foto) Then

            Dialogo.Exibir(Me.Tela_Raiz,
                           Me.Tela_Em_Si,
                           "Apagar",
                           "Não existe uma foto gravada ainda.",
                           , ,
                           , ,
                           Tamanhos_Dialogo_Modal.Normal,
                           , ,
                           AddressOf Me.SetarFocoInicial)

            Exit Sub

        Else

            ' The confirmation dialog defaults to "Não". The deletion itself happens in
            ' ConfirmarApagarFoto only after the user answers.
            Me.DChecker.Forcar_Carregar()

            'Pergunta se deseja apagar a foto
            Dim Dialogo_Apagar_Foto As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Apagar", "Deseja realmente apagar essa foto?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                   , "Não")

            'Manipular o evento do Lostfocus do dialogo
            AddHandler Dialogo_Apagar_Foto.Dialogo_Concluido, AddressOf Me.ConfirmarApagarFoto

        End If


    End Sub

#End Region

#Region "Editar"

    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        Me.Cursor = Cursors.Wait

        'Não continuar se estiver rodando assincrono
        If Me.Verifica_Qualquer_Async = True Then

            Me.Cursor = Cursors.Arrow

            Exit Sub

        End If

        ' ==== Verifica se a pessoa salvou o cadastro:
        ' Responder à pergunta do Lostfocus

        If Me.Novo(True, Procura_Codigo, Usar_Ordem) = False Then

            Me.Cursor = Cursors.Arrow

            ' Novo returned False because the user kept unsaved changes, so nothing is loaded and
            ' the current record stays on screen.
            Exit Sub

        End If

        'Localiza os dados
        If Usar_Ordem Then

            'Localiza
            Call Me._Controlador_Cli_For.Acha1(Function(A) A.Ordem = CLng(Valor_Localizar), Nothing, True)

        Else

            'Localiza
            Call Me._Controlador_Cli_For.Acha1_Codigo(CStr(Valor_Localizar))

            'Verifica a ordem e carrega os controladores secundarios
            Call Me.Cli_For_Sincronizar_Dados_Secundarios()

        End If

        'Carrega Menu Do Cliente/Fornecedor - Chamando Menus Somente Por Triggers
        Call Me.Carrega_Menus()

        'Preenche Foto do cabecalho - Chamando Foto Somente Por Triggers

        'Busco somente os contatos e as mala direta
        Me.Acha_Contatos()

        'Carrega somente a Mala Direta Este sim Assíncrono
        Me.Acha_Mala_Direta()

        'Inicia o DirtyChecker somente no Formulário Principal
        Me.DChecker.Start()

        'Exibe os registro no ReadOnly
        Me.DChecker.Ler_Container(Me.Grid_Foto_Cabecalho, False)

        ' Guarda os dados para consulta
        Me.Guarda_Dados_Persistentes()

        'Retorna o Foco para o Cabecalho
        If Volta_Primeira_Aba = True Then Me._Controlador_Cli_For.Envia_Propriedade_Alterada("Foco_Aba", 0)

        'Carrega Ícone de Bloqueado
        If Me._Controlador_Cli_For.Linha.Bloqueado = True Then
            Me.Sobe_Bloqueado()
        Else
            Me.Desce_Bloqueado()
        End If

        'Carrega ícone de cliente ativo ou inativo
        If Me._Controlador_Cli_For.Linha.Status = 0 Then Me.Sobe_Inativo() Else Me.Desce_Inativo()

        'Carrega ícone de Data Cadastro
        If Not Me._Controlador_Cli_For.Linha.Ultima_Alteracao Is Nothing Then Me.Coloca_Icones_Dt_Cadastro()

        'Carrega ícones por tipo
        Me._UC_Cadastrais.Trocou_Tipo()

        'Carrega status do Cadastro (Regime Normal | Simplesnac)
        If Ambiente.Seguranca.Usa_Simples_Nac = True Then

            'Carrega o ícone de opção pelo simples nacional.
            Me.Desce_Simples_Nac()

            ' This runs only after Desce_Simples_Nac, so the Simples Nacional icon is lowered
            ' before the regime icon is chosen. With the feature off, both icons are raised.
            If Me._Controlador_Cli_For.Linha.Optante_Simples_Nacional Then

                Me.Sobe_Reg_Normal()

            Else

                Me.Desce_Reg_Normal()

            End If

        Else

            Me.Sobe_Simples_Nac()
            Me.Sobe_Reg_Normal()

        End If

        'Carrega status do SPC
        If Ambiente.Seguranca.Usa_SPC = True Then

            'Carrega o Restritivo
            Me.Desce_SPC()

            ' Any Status_SPC value other than 1 or 2 raises the awaiting-analysis icon and lowers
            ' the SPC one. Value 1 leaves the awaiting-analysis icon as Novo left it (raised), so
            ' Novo must keep running before this block.
            If Me._Controlador_Cli_For.Linha.Status_SPC = 2 Then

                ' Aguardando Analise...
                Me.Desce_Aguardando_Analise()
                Me.Sobe_SPC()

            ElseIf Me._Controlador_Cli_For.Linha.Status_SPC = 1 Then

                'Possui Restritivo
                Me.Sobe_SPC()

            Else

                'Não possui Restritivo
                Me.Sobe_Aguardando_Analise()
                Me.Desce_SPC()

            End If

        Else

            Me.Sobe_SPC()

        End If

        'Coloca as Cores (VERMELHO | VERDE | AMARELO) nos ícones [BORDA ESQUERDA SOMENTE] segundo alguns critérios.
        Call UC_Cadastrais.Cores_Dos_Icones_Esquerdos()

        Call UC_Cadastrais.Oculta_Icones_IBGE()

        'Habilita campos Obrigatórios
        Call Me.Libera_Abas_Obrigatorias()

        Me.Cursor = Cursors.Arrow

    End Sub

#End Region

#Region "Nova Linha"

    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False,
                         Optional ByVal Novo_Codigo As Object = 0,
                         Optional ByVal Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        'Se estiver sem o TabControlador, tradicional, cria toda a interface
        If Me.Parent Is Nothing Then Call Me._Tela_Pai.Exibe_Tela_Edicao()

        ' Verifica através do Dirty Checker se os dados foram alterados
        If Verificar_DChecker AndAlso
            Me.DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then

            'Operação cancelada
            Return False

        End If

        ' Limpa as Mensagens de erro (Locais)
        Funcoes.Limpa_Mensagens_Erro(Me._UC_Cadastrais)

        ' Oculta mensagem de Gravado (Botão Gravar)
        Me.B_Gravar.Ocultar_Gravado()

        ' Limpa a Busca lateral
        Me.Busca_Lateral.Limpar()

        'Limpa o filtro bagunça de Contatos, pois existe uma ordem se perdendo
        If Not Me._UC_Efetuados Is Nothing Then Me._UC_Efetuados.Filtro.Text = ""

        'Guarda valores para a nova tela ser iniciada com os dados sincronizados da anterior
        Me.Guarda_Dados_Persistentes()

        ' Incluir registro
        If Novo_Codigo = 0 Then

            ' Desliga os eventos de alteração do cabecalho
            Me.DChecker.Pausado = True

            ' Nova linha
            Me._Controlador_Cli_For.Nova_Linha()

            ' The default type is applied only when it is non-blank after trimming. Nothing or
            ' whitespace leaves whatever Nova_Linha set.
            If Not IsNothing(Me._Tipo_Cli_For_Padrao) AndAlso
                Me._Tipo_Cli_For_Padrao.Trim.Length > 0 Then

                Me._Controlador_Cli_For.Linha.Tipo = Me._Tipo_Cli_For_Padrao

            End If

        End If

        ' Sincroniza os dados de adicionais e cobrança com o controlador principal
        Me.Retorna_Dados_Persistentes()

        ' Retorna o Foco para o cabecalho
        If Not Ignorar_Foco Then Me.Slider_Menu.Seleciona_UserControl(Of CustomerSupplierDetailsView)(Nothing, Nothing)

        ' Desabilita o menu
        Me.Slider_Menu.Habilita_Desabilita_Items(Of CustomerSupplierDetailsView)(False, Nothing)

        'Esconder ícones de Bloqueado, de/para Data Cadastro e Ultima Compra e SPC
        Call Me.Retira_Icones_Cadastrais()

        'Retira Ícone de Data Cadastro
        Me.Retira_Icones_Dt_Cadastro()

        'Apaga variáveis do Ícone de Cor da Borda
        Me._Ultima_Verificacao_Data_Cadastro = Nothing
        ' Both dates are cleared so the border colour checks start fresh for the next record.
        Me._Ultima_Verificacao_Ultima_Compra = Nothing

        ' Habilita o click do botão de Última Alteração
        Me._UC_Cadastrais.Codigo.IsEnabled = True

        'Habilitar Botão de Ultimo Código
        Me._UC_Cadastrais.MenuItem_Prox_Cod.IsEnabled = True

        'Foca o cursor no campo correto
        Me.Setar_Foco(Novo_Codigo, Ignorar_Foco)

        Me.DChecker.Pausado = False

        ' Para nova linha e cadastro de tabela adicional
        If Novo_Codigo = 0 Then Me.Iniciar_DirtyChecker()

        ' Exibe a foto padrão e apaga foto
        Me.Foto_Cabecalho.Imagem = Nothing
        Me.Foto_Padrao.Visibility = Visibility.Visible

        'Sobe ícone de cliente bloqueado
        Me.Sobe_Bloqueado()

        'Sobe ícone de cliente inativo
        Me.Sobe_Inativo()

        'Coloca Status Cadastro
        Me.Sobe_SPC()
        Me.Sobe_Aguardando_Analise()

        'Carrega ícones por tipo
        Me._UC_Cadastrais.Trocou_Tipo()

        'Oculta Ícones de IBGE
        UC_Cadastrais.Oculta_Icones_IBGE()

        'Habilitar campos obrigatórios
        Me.Libera_Abas_Obrigatorias()

        Return True

    End Function

    Private Sub Iniciar_DirtyChecker()

        ' Inicia o dirty checker
        Me.DChecker.Start()

        ' Exibir valores do cabeçalho
        Me.DChecker.Ler_Container(Me.Grid_Foto_Cabecalho, False)

    End Sub

    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0,
                         Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        If Ignorar_Foco = True Then Exit Sub

        'Existe UserControl Focado? Se não existe significa que foi movido pelo Usuário
        If Not IsNothing(Me.Slider_Menu.SelectedItem) AndAlso Me.Slider_Menu.SelectedItem.UserControl.Equals(Me._UC_Cadastrais) Then

            'Está no Cadastral
            Me._UC_Cadastrais.Focus()

            ' Procura_Codigo is an Object compared through late binding. A positive value means a
            ' record was chosen, so the name is selected for editing instead of the code.
            If Procura_Codigo > 0 Then

                'Está na Grid.
                Me._UC_Cadastrais.Nome.Focus()
                Me._UC_Cadastrais.Nome.SelectAll()

            Else

                'Foco no campo Codigo
                If Me._UC_Cadastrais.Codigo.IsEnabled Then
                    Me._UC_Cadastrais.Codigo.Focus()
                Else
                    Me._UC_Cadastrais.Nome.Focus()
                    Me._UC_Cadastrais.Nome.SelectAll()
                End If

            End If

        Else

            'Siga o Foco
            DirectCast(Me.Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).UserControl.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

        End If

    End Sub

#End Region

#Region "Alterar Vendedor"

    Public Sub Remove_Alterar_Vendedor()

        Call Modulo_Animacoes.Ocultar_Tela(Me._Tela_Altera_Vendedor,
                                           200,
                                           0,
                                           True,
                                           AddressOf Me.FocusAposDialogo,
                                           False,
                                           Nothing)

    End Sub

#End Region

#Region "Métodos Públicos"

    Public Sub Habilita_Campos_Por_Tipo()

        ' Only an exact "S" shows the commission grid. Nothing and any other value, including
        ' lowercase, hide it.
        If IsNothing(Me.Controlador_Cli_For.Linha.Tipo) = False AndAlso Me.Controlador_Cli_For.Linha.Tipo = "S" Then

            'Habilitar
            Me._UC_Saidas.Grid_Comissao.Exibir(200, 0)

        Else

            'Desabilitar
            Me._UC_Saidas.Grid_Comissao.Ocultar(200, 0)
            ' Visibility is forced to Collapsed in addition to Ocultar, so the grid ends up
            ' collapsed whatever state Ocultar leaves it in.
            Me._UC_Saidas.Grid_Comissao.Visibility = Visibility.Collapsed

        End If


    End Sub

#End Region

#Region "Mala Direta"

    Private Sub Inclui_Cliente_Mala_Direta()

        Dim Mensagem As String = "Registro adicionado na mala direta."

        Try
            ' An exception's message replaces the success text. The dialog is shown either way and
            ' the exception is not rethrown.
            Call Me.Controlador_Cli_For.Inclui_Cliente_Mala_Direta()
        Catch ex As Exception
            Mensagem = ex.Message
        End Try

        Call Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem, , , , , Tamanhos_Dialogo_Modal.Normal,
                        , ,
                        AddressOf Me.MoveFocusNextAfterDialogo)

    End Sub

#End Region

#Region "Criar, Gravar, Apagar e Pesquisar"

    Public Sub Exibir_Sem_Tela_Busca(ByVal Container As Grid,
                                     ByVal Container_Desabilitar As Grid,
                                     Optional ByVal Visibilidade_Botao_Novo As Visibility = Visibility.Collapsed,
                                     Optional ByVal Tipo_Cli_For_Padrao As String = "",
                                     Optional ByVal Retirar_Chanfro_Ao_Exibir As Boolean = False,
                            Optional ByVal Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Nothing,
                            Optional ByVal Thickness As Thickness? = Nothing,
                            Optional ByVal Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal = Nothing)

        ' Define o Flag de abertura pela Aba ou por MDI
        Me.Abriu_Sem_Tela_Busca = True

        'MODIFICAR A PROPRIEDADE "BORDA_FUNDO_MODULO"
        If Not Borda_Fundo_Modulo = Nothing Then S9_Funcoes.Border_Extensao.Estilo_Borda_Externa(Me.BordaExterna_Cadastro, Borda_Fundo_Modulo)

        'MENU PAI (ABERTURA POR MDI)
        Me._Menu_Pai = Menu_Pai

        'Configurar a Tela
        Call Me.Configura(Nothing)

        ' Bind com o EntityDataSource
        Me.DataContext = Me.Controlador_Cli_For

        'Não Mostra a Thumb de Ocultar no Sliding Menu
        Me.Cabecalho.Mostrar_Chanfro = False

        'Exibe somente o Botão de Fechar a Tela no Cabecalho
        Me.Cabecalho.Mostra_Fechar = True
        Me.Cabecalho.Mostra_Maximizar_Restaurar = False
        Me.Cabecalho.Mostra_Minimizar = False
        Me.Cabecalho.Mostra_Acoplar_Desacoplar = False

        'Oculta botão de busca lateral
        Me.Busca_Lateral.Visibility = Visibility.Hidden

        'Não Mostra o Botão de Apagar
        Me.B_Apagar.Visibility = Visibility.Collapsed

        'Torna o Botão Novo Invisível, pois não estamos na tela de busca
        Me.B_Novo.Visibility = Visibilidade_Botao_Novo

        'Esconde o Botão de Voltar tambem
        Me.B_Voltar.Visibility = Visibility.Collapsed

        ' Ajusta o Botão Gravar já que o Botão apagar desapareceu
        Me.B_Gravar.Margin = New Thickness(0, 0, 0, 0)

        'Define tamanho mínimo da tela
        Me.MinHeight = 500
        Me.MinWidth = 880


        ' With no Thickness given, the padding defaults to 5 on every side.
        If IsNothing(Thickness) Then
            Me.Padding = New Thickness(5)
        Else
            Me.Padding = Thickness
        End If

        ' Define o Primeiro Tipo de Cli Fornecedor para ativar X ou Y
        Me._Tipo_Cli_For_Padrao = Tipo_Cli_For_Padrao

        ' Exibe a tela sem animações
        If Not Container Is Nothing And Not Container_Desabilitar Is Nothing Then
            Call Exibir_Tela(Me, Container, Container_Desabilitar, True,
                             10, 0,
                             , , ,
                             Not Retirar_Chanfro_Ao_Exibir)


            'Cria uma linha
            Call Me.Novo(False, 0, True)

        End If


    End Sub

#End Region

End Class
