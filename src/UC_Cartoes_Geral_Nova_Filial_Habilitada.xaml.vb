Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Utilitarios_Dados

Public Class UC_Cartoes_Geral_Nova_Filial_Habilitada
    Inherits UserControl
    ''' <summary>
    ''' Declared WithEvents so the DirtyChanged handler attaches on its own. It stays Nothing until
    ''' the first Loaded, so Novo, Voltar and F5/Esc must not run before this control has loaded.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    '*******************************Esta parte eu tenho que declarar por cada UserControl*********
    Private _Tela_Pai As Tela_Cartoes
    Public Property Tela_Pai() As Tela_Cartoes
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Cartoes)
            _Tela_Pai = value
        End Set
    End Property
    '******************************************************************************************

    Private Sub UC_Cartoes_Geral_Nova_Filial_Habilitada_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        'Bloqueando o Evento de KeyDown no MainWindow
        e.Handled = True

        ' Uso o Switch Case pois é mais organizado e fácil de ler.
        Select Case e.Key
            Case Key.F2
                ' Bem aqui eu tenho que fazer a validação do dirty checker:
                If B_Gravar_Nova_Filial.IsEnabled = False Then Return
                If B_Gravar_Nova_Filial.IsEnabled = True Then
                    ' Como nesse Bloco eu preciso fazer a validação dos campos em tela eu preciso usar o mesmo método que
                    ' Eu uso quando eu clico no botão gravar, para deixar a validação dos campos de tela obrigatórios com a mensagem
                    ' reduzida.
                    B_Gravar_Nova_Filial.Focus()
                    B_Gravar_Nova_Filial.Gravar(False)
                End If

            Case Key.F5
                If Me.B_Novo_Nova_Filial.IsEnabled = True Then
                    B_Novo_Click()
                End If

            Case Key.Escape
                If Me.B_Voltar_Nova_Filial.IsEnabled = True Then
                    B_Voltar_Click()
                End If

            Case Else
                ' Seta respassse False para que o evento se propague caso o switch anterior não capture o evento
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' A VB Static local in an instance method is kept per instance. The body below therefore runs
    ''' only on this control's first Loaded, and the dirty checker is built once instead of being
    ''' replaced on each reload.
    ''' </summary>
    Private Sub UC_Cartoes_Geral_Nova_Filial_Habilitada_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Essa funçao é caemada cada vez que o usercontrol é ativado. Nao necessariamente quando é criado a primeira vez (A funçao loaded funciona como um reidratador do control)
        'O load do Uc_Busca_Simples(ex: uc_Busca_Avancada) eh chamado depois entao nao tem como usar aqui o Uc_Busca_Simples.Termianou_Pesquisa
        Static Alterou_Tamanho_Fonte As Boolean

        If Alterou_Tamanho_Fonte Then
            'Como solucao temporaria(até descobrir oque acontece na segunda chamada para esse evento) coloquei esse if aqui, para executar apenas o que tem dentro dele se for a primeira vez chamada

            Exit Sub
        End If

        Alterou_Tamanho_Fonte = True

        ' The container must be set before Start, or Start has no fields to watch.
        _DChecker = New DirtyChecker ' Esta é a sintaxe de criação deste objeto

        ' A partir do momento que aqui estiver setado o 'Container'esta declaração já habilita o módulo
        ' do Tela_DirtyChecker;
        _DChecker.Container = Me.Tela_Em_Si

        ' Também a partir daqui o aparecimento de uma nova mensagem de fechamento da tela iniciará a
        ' considerar também o status da propriedade _DChecker.IsDirty. Tudo automaticamente
        _DChecker.Start()

        ' Filial is disabled once a row has been saved. When an existing row is edited, focus
        ' starts on the first field that can still change.
        If Filial.IsEnabled = True Then
            Filial.Focus()
        Else
            Taxa_Adm.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Tying IsEnabled to the dirty flag is what the F2 check above relies on.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As System.Object, e As S9_DirtyChecker.DirtyChangedEventArgs) _
                Handles _DChecker.DirtyChanged

        ' Isto fará com que os botões de Gravar ou de Cancelar fiquem habilitados
        B_Gravar_Nova_Filial.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar_Nova_Filial.Click
        ' Leaves the screen unchanged when the user chooses to keep editing. Otherwise the parent
        ' removes this panel and the unsaved values are dropped.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Nova_Filial,
                                  "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub


        Tela_Pai.UC_Cartoes_Geral.Remove_Tela_Geral_Nova_Info_Complementar()

    End Sub

    Private UC_Ajuda_Fornecedor As Ajuda_Fornecedor_Cartoes
    Private Sub B_Ajuda_Fornecedor_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Fornecedor.MouseUp
        ' A new popup is built only when none exists or the last one is closed, so repeated clicks
        ' never stack copies over the same help button.
        If UC_Ajuda_Fornecedor Is Nothing OrElse
                UC_Ajuda_Fornecedor.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            UC_Ajuda_Fornecedor = New Ajuda_Fornecedor_Cartoes()
            UC_Ajuda_Fornecedor.Mostrar(Me, B_Ajuda_Fornecedor, Nothing)
        End If
    End Sub

    Private UC_Ajuda_Conta_Bancaria As Ajuda_Conta_Bancaria_Cartoes
    Private Sub B_Ajuda_Conta_Bancaria_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Conta_Bancaria.MouseUp
        If UC_Ajuda_Conta_Bancaria Is Nothing OrElse
               UC_Ajuda_Conta_Bancaria.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            UC_Ajuda_Conta_Bancaria = New Ajuda_Conta_Bancaria_Cartoes()
            UC_Ajuda_Conta_Bancaria.Mostrar(Me, B_Ajuda_Conta_Bancaria, Nothing)
        End If
    End Sub


    Private UC_Ajuda_Baixa_Automatica As Ajuda_Baixa_Automatica_Cartoes
    Private Sub B_Ajuda_Baixa_Automatica_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Baixa_Automatica.MouseUp
        If UC_Ajuda_Baixa_Automatica Is Nothing OrElse
               UC_Ajuda_Baixa_Automatica.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            UC_Ajuda_Baixa_Automatica = New Ajuda_Baixa_Automatica_Cartoes()
            UC_Ajuda_Baixa_Automatica.Mostrar(Me, B_Ajuda_Baixa_Automatica, Nothing)
        End If
    End Sub


#Region "Inativar e Bloqueado"
    Private Sub Inativa_Checked_Unchecked(sender As Object, e As RoutedEventArgs) Handles Inativa.Unchecked, Inativa.Checked
        Sobe_Desce_Inativo(Inativa.IsChecked)
    End Sub

    Private Sub Bloqueado_Checked_Unchecked(sender As Object, e As RoutedEventArgs) Handles Bloqueado.Unchecked, Bloqueado.Checked
        Sobe_Desce_Bloqueado(Bloqueado.IsChecked)
    End Sub
#End Region

    Private Sub Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fornecedor.Clicou_Lupa
        ' Lookup restricted to suppliers. Every other partner type is switched off below, and only
        ' three rows are shown per page.
        Dim Filtro As New CustomerSupplierSearchFilterView()
        Dim Tela_Nova As New Tela_Busca_Simples( _
            Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                "Fornecedores - Busca",
                {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                "", "", "Nome", Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                S9_Ambiente.Ambiente.Versao_Shop.Padrao, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        AddHandler Tela_Nova.Alterou_Template,
                Sub(send, Nome_Template)
                    ' Photos are searched only with the full template, both on later template
                    ' changes and for the initial layout set below.
                    Tela_Nova.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                End Sub

        Tela_Nova.Controlador.Pesquisar_Fotos = Tela_Nova.Layout_Inicial = "Busca_Completa_CliFor"
        Tela_Nova.Controlador.Controlador_Filtro.Registros_Pagina = 3
        Tela_Nova.Controlador.Controlador_Filtro.Tipo_Fornecedor = True
        Tela_Nova.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        Tela_Nova.Controlador.Controlador_Filtro.Tipo_Cliente = False
        Tela_Nova.Controlador.Controlador_Filtro.Tipo_Funcionario = False
        Tela_Nova.Controlador.Controlador_Filtro.Tipo_Outros = False
        Tela_Nova.Controlador.Controlador_Filtro.Tipo_Revendedor = False
        AddHandler Tela_Nova.Terminou_Pesquisa,
                Sub(Cancelado, Entidade_Selecionada)
                    If Not Cancelado Then
                        ' A cancelled search leaves the current supplier untouched. Only a
                        ' confirmed pick replaces the key.
                        _Tela_Pai.Controlador.Controlador_Cartao_Filial.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
                    End If
                End Sub

        Tela_Nova.Abrir_Selecao(_Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, Conta_Bancaria, Fornecedor.Text,
                                            New Thickness(30, 25, 30, 25), Fornecedor, False, True, True, True, True)

    End Sub
    Private Sub Botao_Adicionar_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Adicionar_Fornecedor.Click
        Dim Tela_Cli_For As New Tela_Cli_For

        'Trato o Retorno da tela de cliente.
        AddHandler Tela_Cli_For.Gravou_Cli_For,
            Sub(Entidade_Ident_Gravada)
                ' Chamada da função que vai trazer os dados do cliente para a tela

                Tela_Pai.Controlador.Controlador_Cartao_Filial.Detalhe_Fornecedor.Valor_Chave = Entidade_Ident_Gravada.Codigo
                Conta_Bancaria.Focus()
            End Sub


        ' Programacao ao fechar a tela de cli_for
        AddHandler Tela_Cli_For.Fechou_Tela,
            Sub()
                Conta_Bancaria.Focus()
            End Sub

        Tela_Cli_For.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Em_Si, Visibility.Visible, "F", False,
                                           S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, Tela_Pai.Tela_Pai.Menu_Pai)

    End Sub

    Private Sub Conta_Bancaria_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Conta_Bancaria.Clicou_Lupa
        Dim Detalhe_Temp As Detalhes_Sub_Tabela(Of Contas_Bancarias, Administradoras_Cartao_Filial_Conta) =
                                    _Tela_Pai.Controlador.Controlador_Cartao_Filial.Detalhe_Conta_Banc

        Detalhe_Temp.Selecionar(_Tela_Pai.Tela_Raiz, Tela_Em_Si,
                                "Contas Bancárias - Busca",
            Dias_Pagar_Primeira_Parc, Nothing, Conta_Bancaria.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70),
            Conta_Bancaria, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa
        Dim Detalhe_Temp As Detalhes_Sub_Tabela(Of Filiais, Administradoras_Cartao_Filial_Conta) =
                                    _Tela_Pai.Controlador.Controlador_Cartao_Filial.Detalhe_Filial

        Detalhe_Temp.Selecionar(_Tela_Pai.Tela_Raiz, Tela_Em_Si,
                                "Filiais - Busca",
            Taxa_Adm, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70),
            Filial, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As System.Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar_Nova_Filial.Valida_Gravacao
        ' Variável de foco
        Dim V_Foco As Control = B_Novo_Nova_Filial

        Try
            Funcoes.Limpa_Mensagens_Erro(Me)
            'Variável que salva se é inclusão ou não
            Dim Incluindo As Boolean = Tela_Pai.Controlador.Controlador_Cartao_Filial.Linha.Ordem = 0

            'Aqui eu só preciso que o aviso chegue até o usuário
            Tela_Pai.Controlador.Gravar_Filial()

            ' After a successful save the branch is locked, so a saved row can no longer point to
            ' a different branch. Novo unlocks it.
            Filial.IsEnabled = False
            B_Novo_Nova_Filial.Focus()

            'DESBLOQUEANDO O DIRTYCHECKER 
            _DChecker.Start()

            ' LOG: Parte de criação de log
            Dim str_mensagem As String = "Alterou o registro " & Tela_Pai.Controlador.Linha.Codigo
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Controle_de_Contas_Receber_Cartoes,
                        S9_Classe_Dados.Util.Log.[Enum].Telas.Controle_de_Contas_Receber_Cartoes,
                        S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Nenhuma, str_mensagem)

            'Fim da parte de criação de log

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Setting Ocorreu_Erro reports the failed save back to the save button.
            e.Ocorreu_Erro = True
            Select Case ex.Nome_Campo
                ' The card code has no field on this panel, so focus goes to Voltar to lead back
                ' to the parent screen.
                Case "Código Cartão"
                    V_Foco = B_Voltar_Nova_Filial
                Case "Filial"
                    V_Foco = Filial
                    Filial.Mensagem_Erro = ex.Message
                Case "Parcela Mínima"
                    V_Foco = Parcela_Minima
                    Parcela_Minima.Mensagem_Erro = ex.Message
                Case "Parcela Máxima"
                    V_Foco = Parcela_Maxima
                    Parcela_Maxima.Mensagem_Erro = ex.Message
                Case "Fornecedor"
                    V_Foco = Fornecedor
                    Fornecedor.Mensagem_Erro = ex.Message
                Case "Conta Bancária"
                    V_Foco = Conta_Bancaria
                    Conta_Bancaria.Mensagem_Erro = ex.Message
            End Select
            Dim Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si,
                                      "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, V_Foco, False, "", True, False)

        Catch ex As Validacao.Valor_Ja_Esta_na_Lista
            e.Ocorreu_Erro = True
            Select Case ex.Nome_Campo
                Case "Filial"
                    V_Foco = Filial
                    Filial.Mensagem_Atencao = ex.Message
                ' A duplicated installment range marks both limits, because either one may be the
                ' value to change.
                Case "Parcelas"
                    V_Foco = Parcela_Minima
                    Parcela_Minima.Mensagem_Atencao = ex.Message
                    Parcela_Maxima.Mensagem_Atencao = ex.Message
            End Select
            Dim Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si,
                                      "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, V_Foco, False, "", True, False)
        Catch ex As Validacao.Quantidade_Maxima_Itens_Lista
            e.Ocorreu_Erro = True
            Select Case ex.Nome_Campo
                Case "Filiais Contas"
                    ' With too many branch rows, nothing on this panel can fix the error, so focus
                    ' goes to Voltar.
                    V_Foco = B_Voltar_Nova_Filial

            End Select
            Dim Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si,
                                      "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, V_Foco, False, "", True, False)
        Catch ex As Validacao.Campo_Incorreto
            ' Every Campo_Incorreto is shown on the minimum installment field, whatever field the
            ' message names.
            e.Ocorreu_Erro = True
            Dim Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si,
                                      "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Parcela_Minima, False, "", True, False)
            Parcela_Minima.Mensagem_Erro = ex.Message
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dim Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si,
                                      "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, V_Foco, False, "", True, False)
        End Try
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo_Nova_Filial.Click
        ' Isto fará com que se houver alterações ainda não gravadas a mensagem de confirmação
        ' apareça para o usuário
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Nova_Filial,
                          "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ' Não estou certo se está 100%.
        ' Mesmo fazendo o Resume() da instância de _DChecker no Confirma_Cancelar_Alteracoes,
        ' mesmo que cancele a permanência na tela há o disparo do evento DirtyChanged() na classe TelaCadastrosGeral
        ' antes que quando cair aqui tenha sido retornado o status deste travamento
        ' Com esta declaração eu evito isto
        _DChecker.Pausado = True

        ' Código principal
        Filial.IsEnabled = True

        ' The new row is created under the card record currently open in the parent.
        _Tela_Pai.Controlador.Controlador_Cartao_Filial.Nova_Linha(_Tela_Pai.Controlador.Linha)
        Cab_Nome.Text = "Nova Filial Habilitada"

        Filial.Focus()

        ' Limpa as mensagens de Erro e Alerta da tela
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' Isto fará com que a área do tela_Distycheck seja restartada e volte a funcionar a previsão(entre outras funcionalidades) de alterações 
        ' ainda não gravadas
        _DChecker.Start()

    End Sub

    Private Sub Botao_Adicionar_Conta_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Adicionar_Conta.Click
        Dim Tela_Conta_Bancaria As New Tela_Contas_Bancarias

        '.tela abaixo dá trato ao Retorno da tela de Conta_Bancaria
        AddHandler Tela_Conta_Bancaria.Gravou_Conta_Bancaria,
           Sub(Entidade_Ident_Gravada)
                ' Chamada da função que vai trazer os dados da conta bancaria para a tela

                ' Este código executa para o retorno deste evento da tela_Conta_Bancaria.Gravou_Conta_Bancaria
                _Tela_Pai.Controlador.Controlador_Cartao_Filial.Detalhe_Conta_Banc.Valor_Chave = Entidade_Ident_Gravada.Codigo
                Me.Dias_Pagar_Primeira_Parc.Focus()
            End Sub


        'programação para quando fechar a tela de conta bancária
        AddHandler Tela_Conta_Bancaria.Fechou_Tela,
           Sub()
               Dias_Pagar_Primeira_Parc.Focus()
           End Sub

        Tela_Conta_Bancaria.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Em_Si,
                                                         Conta_Bancaria, False, Tela_Pai.Tela_Pai.Menu_Pai)

    End Sub

    Private UC_Ajuda_Dias_Para_Pagar As Ajuda_Dias_Para_Pagar
    Private Sub B_Ajuda_Dias_Para_Pagar_Mouse_Up(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Dias_Para_Pagar.MouseUp
        If UC_Ajuda_Dias_Para_Pagar Is Nothing OrElse
                UC_Ajuda_Dias_Para_Pagar.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            UC_Ajuda_Dias_Para_Pagar = New Ajuda_Dias_Para_Pagar()
            UC_Ajuda_Dias_Para_Pagar.Mostrar(Me, B_Ajuda_Dias_Para_Pagar, Nothing)
        End If

    End Sub

#Region "Efeito Desce e Sobe Inativo e Bloqueado"
    ''' <summary>
    ''' FindResource throws if the storyboard key is missing from this control's resources, so the
    ''' four keys must keep matching the names declared there.
    ''' </summary>
    Public Sub Sobe_Desce_Inativo(Desce As Boolean)
        Dim MyStoryBoard As Media.Animation.Storyboard

        If Desce Then
            MyStoryBoard = Me.FindResource("Desce_Inativo")
        Else
            MyStoryBoard = Me.FindResource("Sobe_Inativo")
        End If
        MyStoryBoard.Begin()

    End Sub

    Public Sub Sobe_Desce_Bloqueado(Desce As Boolean)
        Dim MyStoryBoard As Media.Animation.Storyboard

        If Desce Then
            MyStoryBoard = Me.FindResource("Desce_Bloqueado")
        Else
            MyStoryBoard = Me.FindResource("Sobe_Bloqueado")
        End If
        MyStoryBoard.Begin()

    End Sub
#End Region

End Class
