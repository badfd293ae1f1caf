' Drives the operation step of the tax-class configuration screen: choosing an operation, the
' states it covers and four CFOP codes, and deciding when the later steps may open. The parent
' screen and its controller are found lazily from the logical tree and cached, and every handler
' reaches shared state through them, mainly Controlador_Operacoes. Habilita_Impostos is where this
' file enables the later steps; it reruns on load, on operation name changes, on state checkbox
' changes and when the operation detail's Valor_Salvar changes. Desabilita_Impostos locks those
' steps whenever the operation code is edited. CFOP name changes show or hide product and service
' tabs in three sibling tax controls owned by the parent screen.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes

''' <summary>
''' Interação lógica para UC_Classes_Impostos_Operacao.xaml
''' </summary>
Public Partial Class UC_Classes_Impostos_Operacao

    ''' <summary>
    ''' Searched upward through the logical tree on first use and cached; if the search returns
    ''' Nothing, nothing is cached and the next access searches again.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Configurar_Classes_Impostos
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Logica.Localiza_Logical_Parent(Of Tela_Configurar_Classes_Impostos)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property
    Dim _Tela_Pai As Tela_Configurar_Classes_Impostos
    ''' <summary>
    ''' Taken from the parent screen's Controlador on first use and cached, so Tela_Pai must be
    ''' found first; every handler here shares this one instance.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Classe_Imposto
        Get
            If Me._Controlador Is Nothing Then
                _Controlador = Me.Tela_Pai.Controlador
            End If
            Return _Controlador
        End Get
    End Property
    Dim _Controlador As Classe_Classe_Imposto

    ''' <summary>
    ''' Help popup for the Simples Nacional option, kept so that a new one is opened only after the
    ''' previous one has closed.
    ''' </summary>
    Dim Ajuda As Ajuda_Op_UF_CFOP

    ''' <summary>
    ''' Set once the Valor_SalvarChanged listener is attached, because WPF can raise Loaded again
    ''' each time the control re-enters the tree, and each run would otherwise attach another copy.
    ''' </summary>
    Dim Valor_Salvar_Ligado As Boolean

    ''' <summary>
    ''' Writes the master checkbox's value into every state flag on Controlador_Operacoes, UF_EX
    ''' included; IsChecked is Nothing when the box is indeterminate, and the individual checkboxes
    ''' are not touched directly here.
    ''' </summary>
    Private Sub Todos_Checked_Unchecked(sender As Object, e As RoutedEventArgs) Handles UF_Todos.Checked, UF_Todos.Unchecked
        'Atualiza toda a classe
        Controlador.Controlador_Operacoes.UF_AC = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_AL = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_AM = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_AP = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_BA = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_CE = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_DF = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_ES = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_ES = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_GO = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_MA = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_MG = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_MS = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_MT = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_PA = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_PB = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_PE = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_PI = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_PR = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_RJ = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_RN = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_RO = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_RR = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_RS = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_SC = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_SE = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_SP = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_TO = UF_Todos.IsChecked
        Controlador.Controlador_Operacoes.UF_EX = UF_Todos.IsChecked

    End Sub

    ''' <summary>
    ''' Opens the operation search, titled with the controller's Nome_Tipo_Operacao and seeded with
    ''' the code already typed; it passes UF_Todos and a 200/70 margin Thickness along with the
    ''' parent's root and own screens.
    ''' </summary>
    Private Sub Operacao_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Operacao.Clicou_Lupa
        Controlador.Controlador_Operacoes.Detalhe_Operacao.Selecionar(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "Operações de " & Me.Controlador.Nome_Tipo_Operacao & " - Busca",
                                                                       UF_Todos,
                                                                     , Me.Operacao.Text, ,
                                                                      , , "", ,
                                                                      , New Thickness(200, 70, 200, 70))
    End Sub

    ''' <summary>
    ''' Locks the items at indexes 1 and 2 of the parent's Slider_Passos and its next-step button;
    ''' does nothing while no parent screen is found.
    ''' </summary>
    Private Sub Desabilita_Impostos()
        If Me.Tela_Pai Is Nothing Then Exit Sub

        Me.Tela_Pai.Slider_Passos.Items(1).IsEnabled = False
        Me.Tela_Pai.Slider_Passos.Items(2).IsEnabled = False
        Me.Tela_Pai.B_Proximo_Passo.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Enables the later steps only when three checks pass in order: an operation name is shown,
    ''' the operation line's Tipo_Operacao is "E" or "S", and at least one state box is checked; the
    ''' first failing check locks them instead.
    ''' </summary>
    Private Sub Habilita_Impostos()
        If Me.Tela_Pai Is Nothing Then Exit Sub

        If Me.Operacao_Nome.Text = "" Then
            Desabilita_Impostos()
            Exit Sub
        End If

        ' Any other Tipo_Operacao, including an empty or Nothing value, keeps the steps locked;
        ' e.g. "S" passes while "X" disables.
        If Not {"E", "S"}.Contains(Me.Tela_Pai.Controlador.Controlador_Operacoes.Linha.Tipo_Operacao) Then
            Desabilita_Impostos()
            Exit Sub
        End If

        ' Nullable Or across all 28 state boxes: any single True box makes the result True, e.g.
        ' only UF_SP checked gives True, and when every box is False the result is False.
        Dim Todos_Values As Boolean? = UF_AC.IsChecked Or UF_AL.IsChecked Or UF_AM.IsChecked Or UF_AP.IsChecked Or UF_BA.IsChecked Or UF_CE.IsChecked Or UF_DF.IsChecked Or UF_ES.IsChecked Or
                               UF_GO.IsChecked Or UF_MA.IsChecked Or UF_MG.IsChecked Or UF_MS.IsChecked Or UF_MT.IsChecked Or UF_PA.IsChecked Or UF_PB.IsChecked Or UF_PE.IsChecked Or
                               UF_PI.IsChecked Or UF_PR.IsChecked Or UF_RJ.IsChecked Or UF_RN.IsChecked Or UF_RO.IsChecked Or UF_RR.IsChecked Or UF_RS.IsChecked Or UF_SC.IsChecked Or
                               UF_SE.IsChecked Or UF_SP.IsChecked Or UF_TO.IsChecked Or UF_EX.IsChecked

        If Not Todos_Values Then
            Desabilita_Impostos()
            Exit Sub
        End If

        ' Mirror of Desabilita_Impostos; both must address the same slider items and button, or a
        ' step could stay enabled after a lock.
        Me.Tela_Pai.Slider_Passos.Items(1).IsEnabled = True
        Me.Tela_Pai.Slider_Passos.Items(2).IsEnabled = True
        Me.Tela_Pai.B_Proximo_Passo.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Any edit to the operation code locks the later steps at once; they reopen only through
    ''' Habilita_Impostos, e.g. when Operacao_Nome changes or Valor_SalvarChanged fires.
    ''' </summary>
    Private Sub Operacao_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Operacao.TextChanged
        Desabilita_Impostos()
    End Sub

    ''' <summary>
    ''' Reruns the full check, so clearing the name locks the steps and a filled name can unlock
    ''' them if the other checks also pass.
    ''' </summary>
    Private Sub Operacao_Nome_TextChanged() Handles Operacao_Nome.TextChanged

        Habilita_Impostos()
    End Sub

    ''' <summary>
    ''' The Checked and Unchecked events of each state checkbox land here, but not UF_Todos; any
    ''' change reruns the gate and then hides the state error grid.
    ''' </summary>
    Private Sub UFS_Checked_Unchecked(sender As Object, e As RoutedEventArgs) Handles UF_AC.Unchecked, UF_AL.Unchecked, UF_AM.Unchecked, UF_AP.Unchecked, UF_BA.Unchecked, UF_CE.Unchecked, UF_DF.Unchecked, UF_ES.Unchecked _
                                                        , UF_GO.Unchecked, UF_MA.Unchecked, UF_MG.Unchecked, UF_MS.Unchecked, UF_MT.Unchecked, UF_PA.Unchecked, UF_PB.Unchecked, UF_PE.Unchecked _
                                                        , UF_PI.Unchecked, UF_PR.Unchecked, UF_RJ.Unchecked, UF_RN.Unchecked, UF_RO.Unchecked, UF_RR.Unchecked, UF_RS.Unchecked, UF_SC.Unchecked _
                                                        , UF_SE.Unchecked, UF_SP.Unchecked, UF_TO.Unchecked _
                                                        , UF_AC.Checked, UF_AL.Checked, UF_AM.Checked, UF_AP.Checked, UF_BA.Checked, UF_CE.Checked, UF_DF.Checked, UF_ES.Checked _
                                                        , UF_GO.Checked, UF_MA.Checked, UF_MG.Checked, UF_MS.Checked, UF_MT.Checked, UF_PA.Checked, UF_PB.Checked, UF_PE.Checked _
                                                        , UF_PI.Checked, UF_PR.Checked, UF_RJ.Checked, UF_RN.Checked, UF_RO.Checked, UF_RR.Checked, UF_RS.Checked, UF_SC.Checked _
                                                        , UF_SE.Checked, UF_SP.Checked, UF_EX.Checked, UF_EX.Unchecked, UF_TO.Checked _
                                                        , UF_AC.Unchecked, UF_AC.Checked
        Habilita_Impostos()

        ' Ocultar(0) is followed by forcing Opacity to 0 and Visibility to Hidden, so the grid
        ' ends invisible whatever Ocultar does; Hidden, unlike Collapsed, still reserves its
        ' layout space.
        Grid_Erro_UF.Ocultar(0)
        Grid_Erro_UF.Opacity = 0
        Grid_Erro_UF.Visibility = Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Attaches the Valor_SalvarChanged listener only on the first load, then evaluates the gate
    ''' against the values currently shown.
    ''' </summary>
    Private Sub UC_Classes_Impostos_Operacao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Not Valor_Salvar_Ligado Then
            ' The lambda reruns the gate whenever the operation detail's Valor_Salvar changes;
            ' only the flag guards it, so it stays attached after the control unloads.
            AddHandler Me.Controlador.Controlador_Operacoes.Detalhe_Operacao.Valor_SalvarChanged, Sub()
                                                                                                      Habilita_Impostos()
                                                                                                  End Sub
            Valor_Salvar_Ligado = True
        End If
        Habilita_Impostos()
    End Sub

    ''' <summary>
    ''' Clears the error and warning texts on all four CFOP fields; it runs before each CFOP lookup
    ''' and on each CFOP name change so that stale messages do not remain.
    ''' </summary>
    Private Sub Desabilita_Mensagens()
        CFOP_Prod.Mensagem_Erro = ""
        CFOP_Prod.Mensagem_Atencao = ""
        CFOP_Prod_Cupom.Mensagem_Erro = ""
        CFOP_Prod_Cupom.Mensagem_Atencao = ""
        CFOP_Serv.Mensagem_Erro = ""
        CFOP_Serv.Mensagem_Atencao = ""
        CFOP_Serv_Cupom.Mensagem_Erro = ""
        CFOP_Serv_Cupom.Mensagem_Atencao = ""
    End Sub

    ''' <summary>
    ''' Each CFOP lookup follows one pattern: clear the messages, then open the matching Detalhe
    ''' search titled "CFOP - Busca", seeded with the field's text, passing the field's add button,
    ''' a 180/50 margin and the field itself.
    ''' </summary>
    Private Sub CFOP_Prod_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles CFOP_Prod.Clicou_Lupa
        Desabilita_Mensagens()

        Controlador.Controlador_Operacoes.Detalhe_CFOP_Prod.Selecionar(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "CFOP - Busca",
                                                                      Me.B_Adicionar_CFOP_Prod,
                                                                     , Me.CFOP_Prod.Text, ,
                                                                      , , "", ,
                                                                      , New Thickness(180, 50, 180, 50), Me.CFOP_Prod)
    End Sub

    ''' <summary>
    ''' Same pattern as CFOP_Prod_Clicou_Lupa, for the Cupom product field, its detail and its add
    ''' button.
    ''' </summary>
    Private Sub CFOP_Prod_Cupom_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles CFOP_Prod_Cupom.Clicou_Lupa
        Desabilita_Mensagens()

        Controlador.Controlador_Operacoes.Detalhe_CFOP_Prod_Cupom.Selecionar(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "CFOP - Busca",
                                                                      Me.B_Adicionar_CFOP_Prod_Cupom,
                                                                     , Me.CFOP_Prod_Cupom.Text, ,
                                                                      , , "", ,
                                                                      , New Thickness(180, 50, 180, 50), Me.CFOP_Prod_Cupom)
    End Sub

    ''' <summary>
    ''' Same pattern, for the plain service field with Detalhe_CFOP_Serv and B_Adicionar_CFOP_Serv.
    ''' </summary>
    Private Sub CFOP_Serv_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles CFOP_Serv.Clicou_Lupa
        Desabilita_Mensagens()

        Controlador.Controlador_Operacoes.Detalhe_CFOP_Serv.Selecionar(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "CFOP - Busca",
                                                                      Me.B_Adicionar_CFOP_Serv,
                                                                      , Me.CFOP_Serv.Text, ,
                                                                      , , "", ,
                                                                      , New Thickness(180, 50, 180, 50), Me.CFOP_Serv)
    End Sub

    ''' <summary>
    ''' Same pattern, for the Cupom service field with Detalhe_CFOP_Serv_Cupom and its add button.
    ''' </summary>
    Private Sub CFOP_Serv_Cupom_Clicou_Lupa(Sender As Object, e As RoutedEventArgs) Handles CFOP_Serv_Cupom.Clicou_Lupa
        Desabilita_Mensagens()

        Controlador.Controlador_Operacoes.Detalhe_CFOP_Serv_Cupom.Selecionar(Tela_Pai.Tela_Raiz,
                                                                      Tela_Pai.Tela_Em_Si,
                                                                      "CFOP - Busca",
                                                                      Me.B_Adicionar_CFOP_Serv_Cupom,
                                                                      , Me.CFOP_Serv_Cupom.Text, ,
                                                                      , , "", ,
                                                                      , New Thickness(180, 50, 180, 50), Me.CFOP_Serv_Cupom)
    End Sub

    ''' <summary>
    ''' Only the plain names feed UC_Classes_Impostos_Imposto, while PIS/COFINS gets one flag per
    ''' side that is True when either the plain or the Cupom name is filled; e.g. Prod filled,
    ''' Prod_Cupom empty, Serv empty and Serv_Cupom filled give Imposto (True, False) and PIS/COFINS
    ''' (True, True).
    ''' </summary>
    Private Sub CFOP_Nome_Prod_TextChanged(sender As Object, e As TextChangedEventArgs) Handles CFOP_Nome_Prod.TextChanged
        Desabilita_Mensagens()

        Dim Prod As Boolean
        Dim Serv As Boolean

        Prod = Me.CFOP_Nome_Prod.Text <> ""
        Serv = Me.CFOP_Nome_Serv.Text <> ""

        Tela_Pai.UC_Classes_Impostos_Imposto.Mostra_Esconde_Abas_Produtos(Prod, Serv)

        Prod = Me.CFOP_Nome_Prod.Text <> "" Or Me.CFOP_Nome_Prod_Cupom.Text <> ""
        Serv = Me.CFOP_Nome_Serv.Text <> "" Or Me.CFOP_Nome_Serv_Cupom.Text <> ""

        Tela_Pai.UC_Classes_Impostos_PIS_COFINS.Mostra_Esconde_Abas_Produtos_Servicos(Prod, Serv)
    End Sub

    ''' <summary>
    ''' The ICMS product tab follows the non-receipt product name here as well. It is paired with the
    ''' non-receipt service name.
    ''' </summary>
    Private Sub CFOP_Nome_Prod_Cupom_TextChanged(sender As Object, e As TextChangedEventArgs) Handles CFOP_Nome_Prod_Cupom.TextChanged
        ' Recomputes from all four name fields rather than from the sender, so the outcome is the
        ' same whichever field changed; e.g. filling only Prod_Cupom gives Imposto (False, False)
        ' and PIS/COFINS (True, False).
        Desabilita_Mensagens()

        Dim Prod As Boolean
        Dim Serv As Boolean

        Prod = Me.CFOP_Nome_Prod.Text <> ""
        Serv = Me.CFOP_Nome_Serv.Text <> ""

        Tela_Pai.UC_Classes_Impostos_Imposto.Mostra_Esconde_Abas_Produtos(Prod, Serv)

        Prod = Me.CFOP_Nome_Prod.Text <> "" Or Me.CFOP_Nome_Prod_Cupom.Text <> ""
        Serv = Me.CFOP_Nome_Serv.Text <> "" Or Me.CFOP_Nome_Serv_Cupom.Text <> ""

        Tela_Pai.UC_Classes_Impostos_PIS_COFINS.Mostra_Esconde_Abas_Produtos_Servicos(Prod, Serv)
    End Sub

    ''' <summary>
    ''' Outros_Impostos receives only the plain service flag; e.g. with only CFOP_Nome_Serv_Cupom
    ''' filled it gets False while PIS/COFINS still gets Serv True.
    ''' </summary>
    Private Sub CFOP_Nome_Serv_TextChanged(sender As Object, e As TextChangedEventArgs) Handles CFOP_Nome_Serv.TextChanged
        Desabilita_Mensagens()

        Dim Prod As Boolean
        Dim Serv As Boolean

        Serv = Me.CFOP_Nome_Serv.Text <> ""

        Tela_Pai.UC_Classes_Impostos_Outros_Impostos.Mostra_Esconde_Abas_Servico(Serv)

        Prod = Me.CFOP_Nome_Prod.Text <> "" Or Me.CFOP_Nome_Prod_Cupom.Text <> ""
        Serv = Me.CFOP_Nome_Serv.Text <> "" Or Me.CFOP_Nome_Serv_Cupom.Text <> ""

        Tela_Pai.UC_Classes_Impostos_PIS_COFINS.Mostra_Esconde_Abas_Produtos_Servicos(Prod, Serv)
    End Sub

    ''' <summary>
    ''' The non-receipt service name alone decides the Outros_Impostos service tab, as in
    ''' CFOP_Nome_Serv_TextChanged. PIS/COFINS still uses either service name.
    ''' </summary>
    Private Sub CFOP_Nome_Serv_Cupom_TextChanged(sender As Object, e As TextChangedEventArgs) Handles CFOP_Nome_Serv_Cupom.TextChanged
        ' Prod is recomputed here too because the PIS/COFINS call needs both sides, even though
        ' only a service name changed.
        Desabilita_Mensagens()

        Dim Prod As Boolean
        Dim Serv As Boolean

        Serv = Me.CFOP_Nome_Serv.Text <> ""

        Tela_Pai.UC_Classes_Impostos_Outros_Impostos.Mostra_Esconde_Abas_Servico(Serv)

        Prod = Me.CFOP_Nome_Prod.Text <> "" Or Me.CFOP_Nome_Prod_Cupom.Text <> ""
        Serv = Me.CFOP_Nome_Serv.Text <> "" Or Me.CFOP_Nome_Serv_Cupom.Text <> ""

        Tela_Pai.UC_Classes_Impostos_PIS_COFINS.Mostra_Esconde_Abas_Produtos_Servicos(Prod, Serv)
    End Sub

    ''' <summary>
    ''' Forces the parent's DChecker to load before opening the basic registration form for a new
    ''' CFOP aimed at CFOP_Prod; the three add buttons below differ only in detail object and target
    ''' field.
    ''' </summary>
    Private Sub B_Adicionar_CFOP_Prod_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_CFOP_Prod.Click
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Tela_Pai.Controlador.Controlador_Operacoes.Detalhe_CFOP_Prod.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo, "CFOP", CFOP_Prod, 150)
    End Sub

    Private Sub B_Adicionar_CFOP_Serv_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_CFOP_Serv.Click
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Tela_Pai.Controlador.Controlador_Operacoes.Detalhe_CFOP_Serv.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo, "CFOP", CFOP_Serv, 150)
    End Sub

    Private Sub B_Adicionar_CFOP_Prod_Cupom_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_CFOP_Prod_Cupom.Click
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Tela_Pai.Controlador.Controlador_Operacoes.Detalhe_CFOP_Prod_Cupom.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo, "CFOP", CFOP_Prod_Cupom, 150)
    End Sub

    Private Sub B_Adicionar_CFOP_Serv_Cupom_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_CFOP_Serv_Cupom.Click
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Tela_Pai.Controlador.Controlador_Operacoes.Detalhe_CFOP_Serv_Cupom.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo_Sem_Proximo_Codigo, "CFOP", CFOP_Serv_Cupom, 150)
    End Sub

    ''' <summary>
    ''' Checking and unchecking both call the parent's Configura_ICMS_CSOSN; no value is passed, so
    ''' that method must read the option's state itself.
    ''' </summary>
    Private Sub Impostos_Simples_Nacional_After_Checked() Handles Impostos_Simples_Nacional.After_Checked, Impostos_Simples_Nacional.After_UnChecked
        Tela_Pai.Configura_ICMS_CSOSN()
    End Sub

    ''' <summary>
    ''' A new help popup is created and shown beside the help icon only when none exists or the last
    ''' one has closed; clicks while one is open do nothing.
    ''' </summary>
    Private Sub B_Ajuda_Impostos_Simples_Nacional_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Impostos_Simples_Nacional.MouseUp
        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Ajuda = New Ajuda_Op_UF_CFOP
            Ajuda.Mostrar(Me, Me.B_Ajuda_Impostos_Simples_Nacional)
        End If
    End Sub

End Class
