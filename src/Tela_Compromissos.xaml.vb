' Code-behind for an appointments screen. Its state sits in one Classe_Compromissos controller,
' created lazily and used as the DataContext. On first load it does one of two things: if the
' constructor got a group, it selects that group; otherwise it queries the current user's
' appointments for the day. It then fills the permission lists of a lazily built UC_Permissoes
' panel. Events from the Calendario control lead to re-queries, saves through the controller's
' Contexto_Lista, day-cell decoration, and the edit control opened with a prepared Linha. Edit
' closes, combo changes and the context menu end in re-queries, mostly through
' Atualiza_Tela_Apos_Edicao, which reloads according to the calendar's current template.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Funcoes.Menus
Imports S9_Funcoes.Modulo_Animacoes

Public Class Tela_Compromissos

    ''' <summary>
    ''' Identifies this screen when opening help; the F1 key passes it to Abrir_Ajuda.
    ''' </summary>
    Private _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_Seguranca_Compromissos
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' True while the permissions panel is shown; only Mostra_Seguranca changes it, together with
    ''' the storyboard it plays.
    ''' </summary>
    Private _Menu_Aberto As Boolean = False
    Private _Controlador_Compromissos As Classe_Compromissos
    Public ReadOnly Property Controlador_Compromissos As Classe_Compromissos
        Get
            ' Created on first access, so Loaded, the calendar handlers and the permission setup
            ' all share one controller instance.
            If _Controlador_Compromissos Is Nothing Then _Controlador_Compromissos = New Classe_Compromissos
            Return _Controlador_Compromissos
        End Get
    End Property

    ''' <summary>
    ''' These three values are set only by the three-argument constructor; with the parameterless
    ''' one they stay empty and zero, which gives the default per-user behaviour on load.
    ''' </summary>
    Private _Titulo_OS As String
    Public ReadOnly Property Titulo_OS As String
        Get
            Return _Titulo_OS
        End Get
    End Property

    Private _Descricao_OS As String
    Public ReadOnly Property Descricao_OS As String
        Get
            Return _Descricao_OS
        End Get
    End Property

    Private _Ordem_Grupo_Funcionarios_OS As Integer
    Public ReadOnly Property Ordem_Grupo_Funcionarios_OS As Integer
        Get
            Return _Ordem_Grupo_Funcionarios_OS
        End Get
    End Property

    Public Sub New()

        ' Esta chamada é requerida pelo Windows Form Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização depois da chamada InitializeComponent().

    End Sub

    ''' <summary>
    ''' Me.New runs InitializeComponent first; the stored title and description become the default
    ''' subject and description of appointments created here.
    ''' </summary>
    Public Sub New(Titulo As String, Descricao As String, Ordem_Grupo_Funcionarios As Integer)
        Me.New()
        _Titulo_OS = Titulo
        _Descricao_OS = Descricao
        _Ordem_Grupo_Funcionarios_OS = Ordem_Grupo_Funcionarios
    End Sub

    Private Sub Tela_Compromissos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag is per instance and makes the setup run once, even though WPF can raise
        ' Loaded again when the screen is re-attached.
        Static Carregada As Boolean
        If Carregada Then Exit Sub
        Carregada = True

        Me.DataContext = Controlador_Compromissos

        ' A positive group order selects that group and turns on group search; if a title was also
        ' given, the calendar switches to the Calendario_XML template.
        If Ordem_Grupo_Funcionarios_OS > 0 Then
            Controlador_Compromissos.Ordem_Grupo_Selecionado = Ordem_Grupo_Funcionarios_OS
            Controlador_Compromissos.Pesquisa_Grupo_Funcionarios = True
            If Not String.IsNullOrWhiteSpace(Titulo_OS) Then _
                Calendario.Template_Exibido = Templates_Exibicao_Calendario.Calendario_XML
        Else
            ' Without a group, the start is the current user's appointments for the day.
            Controlador_Compromissos.Consulta_Compromissos_Dia_Funcionario(Ambiente.Usuario_Atual.Instancia.Ordem)
        End If

        ' The lists are unbound while both security lookups fill them and rebound afterwards; keep
        ' the two Acha_Seguranca calls between these lines.
        UC_Permissoes.Desliga_ItemsSource_Listas()
        Controlador_Compromissos.Acha_Seguranca_Funcionario(UC_Permissoes.Controlador_Escritorio_Seguranca)
        Controlador_Compromissos.Acha_Seguranca_Grupo(UC_Permissoes.Controlador_Escritorio_Seguranca)
        UC_Permissoes.Liga_ItemsSource_Listas()

        ' When the lookups found no employee and no group, the lists are reset and the current
        ' user is added with the second argument True.
        If UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Funcionarios_Adicionados.Count = 0 AndAlso UC_Permissoes.Controlador_Escritorio_Seguranca.Lista_Grupos_Adicionados.Count = 0 Then
            UC_Permissoes.Controlador_Escritorio_Seguranca.Limpa_Listas_Seguranca()
            UC_Permissoes.Controlador_Escritorio_Seguranca.Adiciona_Funcionario(Ambiente.Usuario_Atual.Instancia.Ordem, True)
        End If

        Button_Adiciona_Compromisso.Focus()
    End Sub

    ''' <summary>
    ''' Built once through a Static local, with the current user as Ordem_Pai and the optional
    ''' checkbox titled "Pode alterar". It then becomes the only child of Grid_Permissoes, so the
    ''' first access, normally in Loaded, places it on screen.
    ''' </summary>
    Public ReadOnly Property UC_Permissoes As UC_Permissoes(Of View_Compromissos_Grupos, View_Compromissos_Funcionarios)
        Get
            Static _Uc As UC_Permissoes(Of View_Compromissos_Grupos, View_Compromissos_Funcionarios)
            If _Uc Is Nothing Then
                _Uc = New UC_Permissoes(Of View_Compromissos_Grupos, View_Compromissos_Funcionarios)(Nothing, Tela_Raiz, Tela_em_Si)
                _Uc.Controlador_Escritorio_Seguranca.Ordem_Pai = Ambiente.Usuario_Atual.Instancia.Ordem
                _Uc.Controlador_Escritorio_Seguranca.Exibe_CheckBox_Opcional = True
                _Uc.Controlador_Escritorio_Seguranca.Texto_ToolTip_Opcional = "Pode alterar"
                Grid_Permissoes.Children.Clear()
                Grid_Permissoes.Children.Add(_Uc)
            End If
            Return _Uc
        End Get
    End Property

    Private Sub Botao_Seguranca_Click(sender As Object, e As RoutedEventArgs) Handles Botao_Seguranca.Click
        Mostra_Seguranca()
    End Sub

    ''' <summary>
    ''' Toggles the panel: when closed it plays Mostra_Permissoes, when open Esconde_Permissoes.
    ''' With Somente_Esconder True it returns unless the panel is open, so that call can only hide.
    ''' The button Tag is always set to the opposite of the new open state.
    ''' </summary>
    Private Sub Mostra_Seguranca(Optional Somente_Esconder As Boolean = False)
        If Not _Menu_Aberto And Somente_Esconder Then Exit Sub

        Dim Sb As New Storyboard

        If _Menu_Aberto Then
            ' FindResource replaces the Storyboard created above, so the storyboard that runs is
            ' the resource.
            Sb = FindResource("Esconde_Permissoes")
            _Menu_Aberto = False
            Botao_Seguranca.Tag = True
        Else
            Sb = FindResource("Mostra_Permissoes")
            _Menu_Aberto = True
            Botao_Seguranca.Tag = False
        End If

        Sb.Begin()
    End Sub

    ''' <summary>
    ''' The calendar reports a changed appointment for a date, and the controller reloads that date.
    ''' </summary>
    Private Sub Calendario_Alterou_Compromisso(Data_Selecionada As Date) Handles Calendario.Alterou_Compromisso
        Controlador_Compromissos.Consulta_Compromissos(Data_Selecionada)
    End Sub

    ''' <summary>
    ''' DetectChanges runs before SaveChanges so edits made by the calendar directly on tracked
    ''' items are included. A failure shows only a small warning dialog.
    ''' </summary>
    Private Sub Calendario_Alterou_Item(Item_Selecionado As Object) Handles Calendario.Alterou_Item
        Try
            Controlador_Compromissos.Contexto_Lista.ChangeTracker.DetectChanges()
            Controlador_Compromissos.Contexto_Lista.SaveChanges()

        Catch ex As Exception
            Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Não foi possível gravar a alteração.",,,,, Tamanhos_Dialogo_Modal.Pequeno)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the calendar builds its day list. The first and last items give the range used
    ''' for both the holiday lookup of the current branch and the count query, so Lista_Dias must
    ''' not be empty here.
    ''' </summary>
    Private Sub Calendario_Carregou_Lista_Dias() Handles Calendario.Carregou_Lista_Dias

        Dim Data_Inicial As Date = Calendario.Lista_Dias.First.Informacao
        Dim Data_Final As Date = Calendario.Lista_Dias.Last.Informacao

        ' Feriados
        Dim Classe_Feriado As New Classe_Feriados
        Classe_Feriado.Pesquisar_Intervalo_Datas(Data_Inicial,
                                                 Data_Final,
                                                 Ambiente.Filial_Atual.Instancia.Ordem)

        Dim Lista_Quantidades As IList = Controlador_Compromissos.Consulta_Quantidade_Compromissos(Data_Inicial, Data_Final)

        Dim Instancia_Feriado As Feriados
        ' A holiday gets the "Feriado" template and today gets "Atual". Because "Atual" is
        ' assigned later, it wins when today is a holiday.
        For Each ItemExibicao In Calendario.Lista_Dias
            Instancia_Feriado = (From Feriado As Feriados In Classe_Feriado.Lista
                                 Where ItemExibicao.Informacao = Feriado.Data_Feriado).FirstOrDefault
            If Instancia_Feriado IsNot Nothing Then ItemExibicao.Template_Exibir = "Feriado"

            If IsDate(ItemExibicao.Informacao) Then
                Dim Data As Date = ItemExibicao.Informacao
                If Data.Date = Date.Now.Date Then ItemExibicao.Template_Exibir = "Atual"
            End If

            ' With no count list every day shows 0. Otherwise the day takes Soma from the first
            ' entry whose Data equals the day, and a day with no entry gets FirstOrDefault's empty
            ' result.
            If Lista_Quantidades Is Nothing Then
                ItemExibicao.Quantidade_Compromissos = 0
            Else
                ItemExibicao.Quantidade_Compromissos = (From Soma In Lista_Quantidades
                                                        Where Soma.Data = ItemExibicao.Informacao
                                                        Select Soma.Soma).FirstOrDefault
            End If

        Next
    End Sub

    ''' <summary>
    ''' The item is found again in the controller by its Ordem through Acha1, and the edit control
    ''' opens only when that lookup succeeds. Closing the control refreshes the screen, and the
    ''' "Alterar Compromisso" menu option reuses this handler.
    ''' </summary>
    Private Sub Calendario_Clicou_Item(Item_Selecionado As Object) Handles Calendario.Clicou_Item
        Dim OrdemCompromisso As Integer = CType(Item_Selecionado, View_Compromissos).Ordem
        If Controlador_Compromissos.Acha1(Function(C) C.Ordem = OrdemCompromisso) Then
            Dim Uc As New UC_Compromissos_Edicao()
            AddHandler Uc.Fechou_Tela_Compromisso, AddressOf Atualiza_Tela_Apos_Edicao
            Exibir_Tela(Uc, Tela_Raiz, Tela_em_Si, True)
        End If

    End Sub

    ''' <summary>
    ''' Linha is a half-hour slot index on the selected date; the new line gets the selected
    ''' employee, plus the screen's title and description when they were given.
    ''' </summary>
    Private Sub Calendario_Clicou_Posicao_Vazia(Linha As Integer, Coluna As Integer) Handles Calendario.Clicou_Posicao_Vazia
        Dim Uc As New UC_Compromissos_Edicao
        AddHandler Uc.Fechou_Tela_Compromisso, AddressOf Atualiza_Tela_Apos_Edicao

        Dim Hora_Do_Dia As Integer
        Dim Minutos_Do_Dia As Integer
        Dim Meio_Hora As Integer = 30

        Controlador_Compromissos.Nova_Linha()
        Controlador_Compromissos.Linha.Ordem_Funcionario = Controlador_Compromissos.Ordem_Funcionario_Selecionado

        If Not String.IsNullOrWhiteSpace(Titulo_OS) Then Controlador_Compromissos.Linha.Assunto = Titulo_OS
        If Not String.IsNullOrWhiteSpace(Descricao_OS) Then Controlador_Compromissos.Linha.Descricao = Descricao_OS

        ' Example: Linha 19 gives 570 minutes, so hour 9 and minute 30. Linha 48 gives hour 24,
        ' which wraps to 0. The time text is not zero-padded, so Linha 18 builds "dd/MM/yyyy
        ' 9:0:00" before conversion to the date field.
        Hora_Do_Dia = (Linha * Meio_Hora) \ 60
        If Hora_Do_Dia = 24 Then Hora_Do_Dia = 0
        Minutos_Do_Dia = (Linha * Meio_Hora) Mod 60
        Controlador_Compromissos.Linha.Hora_Inicial = Format(Calendario.Data_Selecionada, "dd/MM/yyyy") & " " &
                                                      Hora_Do_Dia & ":" & Minutos_Do_Dia & ":00"

        ' Every appointment created from an empty cell lasts exactly one slot: the end is the
        ' start plus 30 minutes.
        Controlador_Compromissos.Linha.Hora_Final = DateAdd(DateInterval.Minute,
                                                            Meio_Hora,
                                                            Controlador_Compromissos.Linha.Hora_Inicial.Value)

        Exibir_Tela(Uc, Tela_Raiz, Tela_em_Si, True)

    End Sub

    ''' <summary>
    ''' Only Border senders act, and only when the calendar has a selected item. The Border Tag text
    ''' picks the action, so these Case strings must match the tags exactly.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        If sender.GetType = GetType(Border) Then

            If Calendario.Item_Selecionado Is Nothing Then Exit Sub
            Dim Parametro As String = CType(sender, Border).Tag
            Dim Compromisso As View_Compromissos = Calendario.Item_Selecionado

            Select Case Parametro
                Case "Remarcar para amanhã"
                    ' Tomorrow comes from the controller's MSSQL_GetDate value plus one day. The
                    ' selected date is then re-queried so the moved item leaves the view.
                    Controlador_Compromissos.Alterar_Data_Compromisso(Compromisso.Ordem, Controlador_Compromissos.MSSQL_GetDate.AddDays(1))
                    Controlador_Compromissos.Consulta_Compromissos(Calendario.Data_Selecionada)

                Case "Remarcar para outra data"
                    Dim Uc As New NovaDataUserControl(Tela_Raiz)
                    ' The lambda captures Compromisso, so the item selected when the menu was
                    ' clicked is changed even if the selection moves while the dialog is open.
                    AddHandler Uc.Retorna_Nova_Data, Sub(Nova_Data As Date)
                                                         Controlador_Compromissos.Alterar_Data_Compromisso(Compromisso.Ordem, Nova_Data)
                                                         Controlador_Compromissos.Consulta_Compromissos(Calendario.Data_Selecionada)
                                                     End Sub
                    Exibir_Tela(Uc, Tela_Raiz, Tela_em_Si, True)

                Case "Mover para outro funcionário"
                    ' The same list that fills the employee combo decides whether moving is
                    ' allowed at all; an empty list shows a warning and stops.
                    If Controlador_Compromissos.Lista_Funcionarios_Alteracao.Count = 0 Then
                        Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Você não tem permissão para alterar compromisso de nenhum outro funcionário.",,,,, Tamanhos_Dialogo_Modal.Pequeno,, Calendario)
                        Exit Sub
                    End If

                    Dim Uc As New ChangeCommitmentEmployeeControl(Tela_Raiz)
                    Uc.Combo_Funcionarios.ItemsSource = Controlador_Compromissos.Lista_Funcionarios_Alteracao
                    AddHandler Uc.Retorna_Novo_Funcionario, Sub(Ordem As Integer)
                                                                Controlador_Compromissos.Alterar_Funcionario_Compromisso(Compromisso.Ordem, Ordem)
                                                                Controlador_Compromissos.Consulta_Compromissos(Calendario.Data_Selecionada)
                                                            End Sub
                    Exibir_Tela(Uc, Tela_Raiz, Tela_em_Si, True)

                Case "Alterar Compromisso"
                    Calendario_Clicou_Item(Compromisso)
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Nova_Linha must have filled Hora_Inicial and Hora_Final, since their Value is read. Each
    ''' keeps its time of day but takes the controller's Data_Selecionada as its date; for example,
    ''' 08:00 on any day becomes 08:00 on the selected day.
    ''' </summary>
    Private Sub Button_Adiciona_Compromisso_Click() Handles Button_Adiciona_Compromisso.Click
        Dim Uc_Agenda As New UC_Compromissos_Edicao()
        AddHandler Uc_Agenda.Fechou_Tela_Compromisso, AddressOf Atualiza_Tela_Apos_Edicao
        Controlador_Compromissos.Nova_Linha()

        Controlador_Compromissos.Linha.Ordem_Funcionario = Controlador_Compromissos.Ordem_Funcionario_Selecionado
        Controlador_Compromissos.Linha.Hora_Inicial = New Date(Controlador_Compromissos.Data_Selecionada.Year,
                                                               Controlador_Compromissos.Data_Selecionada.Month,
                                                               Controlador_Compromissos.Data_Selecionada.Day,
                                                               Controlador_Compromissos.Linha.Hora_Inicial.Value.Hour,
                                                               Controlador_Compromissos.Linha.Hora_Inicial.Value.Minute,
                                                               Controlador_Compromissos.Linha.Hora_Inicial.Value.Second)

        Controlador_Compromissos.Linha.Hora_Final = New Date(Controlador_Compromissos.Data_Selecionada.Year,
                                                             Controlador_Compromissos.Data_Selecionada.Month,
                                                             Controlador_Compromissos.Data_Selecionada.Day,
                                                             Controlador_Compromissos.Linha.Hora_Final.Value.Hour,
                                                             Controlador_Compromissos.Linha.Hora_Final.Value.Minute,
                                                             Controlador_Compromissos.Linha.Hora_Final.Value.Second)

        If Not String.IsNullOrWhiteSpace(Titulo_OS) Then Controlador_Compromissos.Linha.Assunto = Titulo_OS
        If Not String.IsNullOrWhiteSpace(Descricao_OS) Then Controlador_Compromissos.Linha.Descricao = Descricao_OS

        Exibir_Tela(Uc_Agenda, Tela_Raiz, Tela_em_Si, True)
    End Sub

    ''' <summary>
    ''' All keys are marked handled up front and reset in Case Else, so only F1, F5 and Escape stop
    ''' routing. F5 and Escape do nothing while their controls are disabled.
    ''' </summary>
    Private Sub Tela_Compromissos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F5
                If Button_Adiciona_Compromisso.IsEnabled Then Button_Adiciona_Compromisso_Click()

            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' When the grouping screen finishes, the selection is cleared to 0 and the grouping list is
    ''' reloaded.
    ''' </summary>
    Private Sub B_Adicionar_Editar_Agrupamento_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Editar_Agrupamento.Click
        Dim Uc As New Tela_Compromissos_Agrupamento
        AddHandler Uc.Concluiu_Agrupamento, Sub()
                                                Controlador_Compromissos.Ordem_Agrupamento_Selecionado = 0
                                                Controlador_Compromissos.Preenche_Lista_Agrupamentos()
                                            End Sub
        Exibir_Tela(Uc, Tela_Raiz, Tela_em_Si, True)
    End Sub

    ''' <summary>
    ''' The selected order is copied first because the completion handler clears the selection
    ''' before reloading. It sets the copy back afterwards so the same grouping stays selected.
    ''' </summary>
    Private Sub B_Editar_Agrupamento_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Agrupamento.Click
        If Controlador_Compromissos.Ordem_Agrupamento_Selecionado = 0 Then Exit Sub
        Dim OrdemAgrupamento As Integer = Controlador_Compromissos.Ordem_Agrupamento_Selecionado
        Dim Uc As New Tela_Compromissos_Agrupamento
        Uc.Controlador.Acha1_Agrupamento(Controlador_Compromissos.Ordem_Agrupamento_Selecionado)

        AddHandler Uc.Concluiu_Agrupamento, Sub()
                                                Controlador_Compromissos.Ordem_Agrupamento_Selecionado = 0
                                                Controlador_Compromissos.Preenche_Lista_Agrupamentos()
                                                Controlador_Compromissos.Ordem_Agrupamento_Selecionado = OrdemAgrupamento
                                            End Sub
        Exibir_Tela(Uc, Tela_Raiz, Tela_em_Si, True)
    End Sub

    ''' <summary>
    ''' Only MENU_CONFIGURAR_TELA is handled; any other menu type is ignored.
    ''' </summary>
    Private Sub Menu_Opcoes_Clientes_Click(sender As Object, e As RoutedEventArgs)

        ' Retorna o tipo de menu clicado
        Dim Tipo_Menu As String = Retorna_Menu_Clicado(e.OriginalSource)

        Select Case Tipo_Menu
            Case "MENU_CONFIGURAR_TELA" : Menu_Configurar_Tela_MouseDown()

        End Select
    End Sub

    Public Sub Menu_Configurar_Tela_MouseDown()
        ' The configuration control receives the controller's Configuracoes.
        Dim Uc_Escritorio_Compromissos_Configuracao As New UC_Escritorio_Compromissos_Configuracao(Controlador_Compromissos.Configuracoes)
        Exibir_Tela(Uc_Escritorio_Compromissos_Configuracao, Tela_Raiz, Tela_em_Si, True)
    End Sub

    ''' <summary>
    ''' Changing any of the four combos runs the same template-based refresh.
    ''' </summary>
    Private Sub Combo_Visualizacao_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Visualizacao.SelectionChanged, Combo_Grupos_Funcionarios.SelectionChanged, _
        Combo_Agrupamento.SelectionChanged, _
        Combo_Funcionarios.SelectionChanged
        Atualiza_Tela_Apos_Edicao()
    End Sub

    ''' <summary>
    ''' Calendario_XML re-queries appointments and Dias_Mes recomputes day templates and counts; any
    ''' other template refreshes nothing here.
    ''' </summary>
    Private Sub Atualiza_Tela_Apos_Edicao()
        Select Case Calendario.Template_Exibido
            Case Templates_Exibicao_Calendario.Calendario_XML
                Controlador_Compromissos.Consulta_Compromissos()

            Case Templates_Exibicao_Calendario.Dias_Mes
                Calendario_Carregou_Lista_Dias()
        End Select
    End Sub

End Class
