' Code-behind for a docked WPF screen that edits the ordered list of collection steps configured
' for a chosen type at the current branch. The constructor binds the screen to one
' Classe_Grupos_Passos_Cobranca instance, and every button, checkbox and combo handler changes
' that shared controller and then asks it to recompute its modified flag. Choosing Tipo loads the
' steps through Acha1, which raises Busca_Completa_Concluida, and the screen reacts by showing or
' hiding a hint balloon. Clicking a row's button opens a per-type configuration screen. Saving is
' a two-stage flow: B_Gravar starts a confirmation balloon, and its Verifica_Sucesso callback
' writes the data and the log.
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Windows.Media.Animation
Imports System.Threading
Imports S9_Excecao

''' <summary>
''' Most lookups inside the list, such as error display and focus changes, target only the last row,
''' found through Localiza_Objeto_Ultimo_Item, because steps are added and removed only at the end.
''' </summary>
Public Class Tela_Passos_De_Cobranca
    Inherits JaltaRioTela_Acoplavel

    ' *******************************************************************************************
    ' DADOS DE LOG
    ' *******************************************************************************************
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Passos_De_Cobranca

    ''' <summary>
    ''' Passed to Abrir_Ajuda when F1 is pressed, so the help that opens is the one for this screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property


    ''' <summary>
    ''' WithEvents lets the Handles clauses below react to the controller's Busca_Completa_Concluida
    ''' and PropertyChanged events.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Grupos_Passos_Cobranca
    ''' <summary>
    ''' Exists only while the add-steps balloon is shown by Mostra_Balao_Adicione_Passos, and is set
    ''' back to Nothing when the balloon is hidden.
    ''' </summary>
    Private WithEvents _Timer As Timers.Timer = Nothing

    ' *******************************************************************************************
    ' CONSTRUTOR
    ' *******************************************************************************************
    Public Sub New()
        MyBase.New()

        ' A chamada a InitializeComponent() é necessária para o Designer.
        Me.InitializeComponent()

        ' Adiciona qualquer inicialização depois da chamada a InitializeComponent().
        Lista_Passos.AddHandler(ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Botao_Lista_Passo_Click))

        ' Checked and Unchecked both go to the same handler, so ticking and unticking a row's
        ' checkbox each trigger a modified check. The Click handler above is registered on
        ' Lista_Passos once and catches clicks bubbling up from every row.
        Lista_Passos.AddHandler(CheckBox.CheckedEvent, New RoutedEventHandler(AddressOf CheckBox_Obrigatorio_Passo_Checked))
        Lista_Passos.AddHandler(CheckBox.UncheckedEvent, New RoutedEventHandler(AddressOf CheckBox_Obrigatorio_Passo_Checked))

        ' ComboBox.SelectionChangedEvent is the shared Selector routed event, so a selection
        ' change in any selector inside Lista_Passos, or on the list itself, reaches this handler.
        Lista_Passos.AddHandler(ComboBox.SelectionChangedEvent, New RoutedEventHandler(AddressOf ComboBox_Tipo_Passo_SelectionChanged))

        ' XAML bindings on this screen resolve against the controller, so the screen and its
        ' bindings share the same instance.
        Me.DataContext = Controlador
        With Controlador

            ' Desabilita_Buscas is True only while the three branch values are written and is
            ' switched back afterwards, so the branch detail is prefilled with searching turned
            ' off.
            .Detalhe_Filial.Desabilita_Buscas = True
            .Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
            .Detalhe_Filial.Valor_Chave = Ambiente.Filial_Atual.Instancia.Codigo
            .Detalhe_Filial.Valor_Detalhe = Ambiente.Filial_Atual.Instancia.Nome
            .Detalhe_Filial.Desabilita_Buscas = False

        End With
    End Sub


    Public ReadOnly Property Controlador As Classe_Grupos_Passos_Cobranca
        Get
            Return _Controlador
        End Get
    End Property
    ' *******************************************************************************************
    ' EVENTOS BOTOES PASSOS
    ' *******************************************************************************************
    Private Sub B_Adicionar_Passo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Passo.Click
        ' The hint balloon is hidden before the permission check, so it goes away even when the
        ' user is not allowed to add.
        Esconde_Balao_Adicione_Passos()

        ' Adding a step needs the alteration right on "Config_Passos_Cobranca"; the call is made
        ' with B_Gravar as its control argument.
        If Not (S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Config_Passos_Cobranca", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Alteracao, B_Gravar, "", True)) Then
            Exit Sub
        End If

        ' Defaults to the add button. It is replaced in the catch blocks by the control the error
        ' dialog should point to.
        Dim Item_Focado As Object = B_Adicionar_Passo
        Try
            ' The controller may refuse to add a row. It throws Campo_Obrigatorio_Branco when the
            ' current last step is incomplete, and Quantidade_Maxima_Itens_Lista at the limit.
            ' Both cases are handled below.
            Controlador.Adiciona_Item_Lista()
            Controlador.Verifica_Modificado()

            ' Runs at ApplicationIdle so the ListBoxItem for the row just added has been generated
            ' before it is searched. Earlier, ContainerFromIndex would find no container, and the
            ' new row's type combo would not receive focus.
            Dispatcher.BeginInvoke(Sub()
                                       Dim Cmb As ComboBox = (From Item In Arvore_Visual.Localiza_Visual_Children_Recursivo(Of ComboBox)(CType(Lista_Passos.ItemContainerGenerator.ContainerFromIndex(Lista_Passos.ItemContainerGenerator.Items.Count - 1), ListBoxItem), Nothing).ToList
                                                              Where Item.Name = "Combo_Tipo_Passo").FirstOrDefault
                                       If Cmb IsNot Nothing Then
                                           Cmb.Focus()
                                       End If
                                   End Sub, Windows.Threading.DispatcherPriority.ApplicationIdle)
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' "Tipo Passo" means the last row has no type chosen. The error goes on that row's
            ' combo, while any other missing field is reported on the row's configure button.
            If ex.Nome_Campo = "Tipo Passo" Then
                Item_Focado = Localiza_Objeto_Ultimo_Item(Of JaltaRioComboBox)("Combo_Tipo_Passo")
                Mostra_Mensagem_Erro_Na_Combo(ex.Message)
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Item_Focado, Nothing, "", TextAlignment.Center, False, True, False)
            Else
                ' Shows the error grid beside the last row's configure button with the message as
                ' its tooltip; Botao_Lista_Passo_Click hides it again.
                Item_Focado = Localiza_Objeto_Ultimo_Item(Of Button)("B_Configurar_Passo")
                Mostra_Mensagem_Erro_Botao_Configuracao("Configure o ultimo passo antes de continuar.")
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Configure o ultimo passo antes de continuar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Item_Focado, Nothing, "", TextAlignment.Center, False, True, False)
            End If
        Catch ex As Excecoes.Validacao.Quantidade_Maxima_Itens_Lista
            ' Focus returns to the add button because no new row was created.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A quantidade máxima de passos configurados já foi atingida.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Adicionar_Passo, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Only the last step is removed. The checks run in order: deletion right, then permission to
    ''' alter steps in progress, then an empty list, then confirmation.
    ''' </summary>
    Private Sub B_Apagar_Passo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar_Passo.Click
        If Not (S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Config_Passos_Cobranca", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Exclusao, B_Gravar, "", True)) Then
            Exit Sub
        End If

        ' This permission is read from the controller, separately from the security check above.
        If Not Controlador.Controlador_Permissoes.PODE_ALTERAR_PASSO_EM_ANDAMENTO Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para alterar passos em andamento.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar_Passo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        Try
            ' With no steps there is nothing to remove, so the user is told and no confirmation is
            ' asked.
            If Controlador.Lista_Passos_Contagem = 0 Then
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não existe nenhum passo de cobrança para ser removido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar_Passo, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            Else
                ' Only an exact "Não" cancels; any other returned option goes on to remove the
                ' step.
                Dim Opcao_Dialogo As String = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Deseja realmente remover o último passo configurado?", B_Apagar_Passo, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Media)

                If Opcao_Dialogo = "Não" Then
                    Exit Sub
                End If

                ' Verifica_Modificado always follows a list change so the controller's Modificado
                ' flag reflects the removal.
                Controlador.Remove_Item_Lista()
                Controlador.Verifica_Modificado()

            End If

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same checks as removing one step, but on confirmation the controller clears the whole list.
    ''' </summary>
    Private Sub B_Apagar_Todos_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar_Todos.Click
        If Not (S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Config_Passos_Cobranca", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Exclusao, B_Gravar, "", True)) Then
            Exit Sub
        End If
        If Not Controlador.Controlador_Permissoes.PODE_ALTERAR_PASSO_EM_ANDAMENTO Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para alterar passos em andamento.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar_Passo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        Try
            If Controlador.Lista_Passos_Contagem = 0 Then
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não existe nenhum passo de cobrança para ser removido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar_Passo, Nothing, "", TextAlignment.Center, False, True, False)
            Else
                ' The confirmation names this button as its control argument, while the
                ' single-removal handler uses B_Apagar_Passo.
                Dim Opcao_Dialogo As String = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Deseja realmente remover todos os passos configurados?", B_Apagar_Todos, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Media)
                If Opcao_Dialogo = "Não" Then
                    Exit Sub
                Else
                    Controlador.Apagar_Todos()
                    Controlador.Verifica_Modificado()
                End If
            End If
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Handles every Click bubbling from Lista_Passos. CheckBox also raises ButtonBase.ClickEvent,
    ''' so the Button test keeps checkbox clicks out of this path.
    ''' </summary>
    Private Sub Botao_Lista_Passo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If TypeOf e.OriginalSource Is Button Then
            ' Clears any error left on the last row's combo and configure button before the click
            ' is evaluated.
            Mostra_Mensagem_Erro_Na_Combo("")                'Setado mesmo que o botão tenha sido pressionado por atalho do teclado
            Oculta_Mensagem_Erro_Botao_Configuracao()

            ' The step being configured is the DataContext of the ListBoxItem that contains the
            ' clicked button, so a button in any row configures its own row.
            Dim item_selecionado As Grupos_Passos_Cobranca_Itens = CType(Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioListBoxItem)(CType(e.OriginalSource, Button), Nothing), FrameworkElement).DataContext

            If Not Controlador.Controlador_Permissoes.PODE_ALTERAR_PASSO_EM_ANDAMENTO Then
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" + Ambiente.Usuario_Atual.Instancia.Apelido + "' não tem permissão para alterar passos em andamento.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Apagar_Passo, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If


            ' A row without a type cannot be configured because the screen to open is chosen by
            ' that type; the error is shown on the last row's combo.
            If item_selecionado.Tipo_Passo Is Nothing OrElse item_selecionado.Tipo_Passo = "" Then
                Mostra_Mensagem_Erro_Na_Combo("Precisa selecionar um tipo antes de configurar.")
                Exit Sub
            Else
                ' Each configuration screen receives the current step count and the previous
                ' step's delay in days, as computed by the controller for this item.
                Dim qtd As Integer = Controlador.Lista_Passos_Contagem
                Dim qtd_dias_passo_anterior As Integer = Controlador.Dia_Atraso_Passo_Anterior(item_selecionado)

                ' Tipo_Passo holds a code string, matched against the Ler_Codigo value of each
                ' Passos_Cobranca member. A type outside these six cases opens nothing.
                Select Case item_selecionado.Tipo_Passo
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Passos_Cobranca.EnviaCartaInformal)
                        Dim Controlador_Carta As Classe_Configuracoes_Individuais_Cobranca = New Classe_Configuracoes_Individuais_Cobranca("Enviar Carta Informal", item_selecionado, qtd, qtd_dias_passo_anterior)
                        Dim tela As New UC_Configuracao_Carta(Controlador_Carta)

                        ' Tells the opened screen which button to return focus to.
                        tela.Botao_Retorna_Foco = CType(e.OriginalSource, Button)

                        Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Passos_Cobranca.EnviaCartaRegistrada)
                        Dim Controlador_Carta As Classe_Configuracoes_Individuais_Cobranca = New Classe_Configuracoes_Individuais_Cobranca("Enviar Carta Registrada", item_selecionado, qtd, qtd_dias_passo_anterior)
                        Dim tela As New UC_Configuracao_Carta(Controlador_Carta)

                        tela.Botao_Retorna_Foco = CType(e.OriginalSource, Button)

                        Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Passos_Cobranca.EnviaE_Mail)
                        Dim Controlador_Email As Classe_Configuracoes_Individuais_Cobranca = New Classe_Configuracoes_Individuais_Cobranca("Enviar E-mail", item_selecionado, qtd, qtd_dias_passo_anterior)
                        Dim tela As New UC_Configuracao_Email(Controlador_Email)

                        tela.Botao_Retorna_Foco = CType(e.OriginalSource, Button)

                        Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Passos_Cobranca.EnviaProtesto)
                        Dim Controlador_Protesto As Classe_Configuracoes_Individuais_Cobranca = New Classe_Configuracoes_Individuais_Cobranca("Enviar para Protesto", item_selecionado, qtd, qtd_dias_passo_anterior)
                        Dim tela As New UC_Configuracao_Protesto(Controlador_Protesto)

                        tela.Botao_Retorna_Foco = CType(e.OriginalSource, Button)

                        Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)


                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Passos_Cobranca.Ligacao)

                        Dim Controlador_Ligacao As Classe_Configuracoes_Individuais_Cobranca = New Classe_Configuracoes_Individuais_Cobranca("Fazer Ligação", item_selecionado, qtd, qtd_dias_passo_anterior)
                        ' Calls and collector visits share one description-only screen, and the
                        ' enum value passed with it selects the variant.
                        Dim tela As New UC_Configuracao_Somente_Descricao(Controlador_Ligacao, Enumerador.Financeiro.Passos_Cobranca.Ligacao)

                        tela.Botao_Retorna_Foco = CType(e.OriginalSource, Button)

                        Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Passos_Cobranca.VisitaCobrador)

                        Dim Controlador_Ligacao As Classe_Configuracoes_Individuais_Cobranca = New Classe_Configuracoes_Individuais_Cobranca("Visita do Cobrador", item_selecionado, qtd, qtd_dias_passo_anterior)
                        Dim tela As New UC_Configuracao_Somente_Descricao(Controlador_Ligacao, Enumerador.Financeiro.Passos_Cobranca.VisitaCobrador)

                        tela.Botao_Retorna_Foco = CType(e.OriginalSource, Button)

                        Modulo_Animacoes.Exibir_Tela(tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both checkbox states land here, so the modified flag is recomputed whenever a row's checkbox
    ''' is ticked or cleared.
    ''' </summary>
    Private Sub CheckBox_Obrigatorio_Passo_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Controlador.Verifica_Modificado()
    End Sub
    Private Sub ComboBox_Tipo_Passo_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        Controlador.Verifica_Modificado()
    End Sub

    ''' <summary>
    ''' Public so other code can return focus to the list after a configuration screen is closed.
    ''' Both focus helpers act on the last row of Lista_Passos.
    ''' </summary>
    Public Sub Setar_Foco_Apos_Concluir_Configuracoes()
        Dim Check_Obrigatorio As CheckBox = Localiza_Objeto_Ultimo_Item(Of CheckBox)("Obrigatorio_Passo")
        Check_Obrigatorio.Focus()
    End Sub

    ''' <summary>
    ''' Puts focus back on the last row's configure button, so the user can reopen the
    ''' configuration.
    ''' </summary>
    Public Sub Setar_Foco_Apos_Cancelar_Configuracoes()
        Dim Botao_Configurar As Button = Localiza_Objeto_Ultimo_Item(Of Button)("B_Configurar_Passo")
        Botao_Configurar.Focus()
    End Sub


    ''' <summary>
    ''' Passing "" clears the message, as Botao_Lista_Passo_Click does. The combo also takes focus,
    ''' and lookup errors are shown in a dialog instead of being thrown.
    ''' </summary>
    Public Sub Mostra_Mensagem_Erro_Na_Combo(ByVal Mensagem As String)
        Try
            Dim Cmb As JaltaRioComboBox = Localiza_Objeto_Ultimo_Item(Of JaltaRioComboBox)("Combo_Tipo_Passo")
            Cmb.Mensagem_Erro = Mensagem
            Cmb.Focus()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    ''' <summary>
    ''' The error appears as a visible grid whose tooltip carries the text.
    ''' </summary>
    Private Sub Mostra_Mensagem_Erro_Botao_Configuracao(ByVal Erro As String)
        Try
            Dim grid_erro As Grid = Localiza_Objeto_Ultimo_Item(Of Grid)("Grid_Erro_Configuracao")
            grid_erro.ToolTip = Erro
            grid_erro.Visibility = Windows.Visibility.Visible
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    ''' <summary>
    ''' Collapsed, not just Hidden, so the grid stops taking layout space.
    ''' </summary>
    Private Sub Oculta_Mensagem_Erro_Botao_Configuracao()
        Try
            Dim grid_erro As Grid = Localiza_Objeto_Ultimo_Item(Of Grid)("Grid_Erro_Configuracao")
            grid_erro.Visibility = Windows.Visibility.Collapsed

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    '' *******************************************************************************************
    '' EVENTOS DA TELA
    '' *******************************************************************************************
    Private Sub Tela_Carregada(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Focus starts on Tipo because nothing loads until a type is chosen.
        Tipo.Focus()
    End Sub

    ''' <summary>
    ''' Closing is blocked only when the controller reports unsaved changes and the user answers
    ''' "Não"; setting e.Cancelar keeps the screen open.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As System.Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        If Controlador.Modificado Then
            Dim Opcao_Dialogo As String
            Opcao_Dialogo = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja sair assim mesmo?", B_Limpar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Media)

            If Opcao_Dialogo = "Não" Then
                e.Cancelar = True
            End If
        End If
    End Sub

    '' *******************************************************************************************
    '' EVENTOS DO BOTAO GRAVAR
    '' *******************************************************************************************
    Private Sub B_Gravar_Valida_Gravacao() Handles B_Gravar.Click
        ' Saving is not done here. The balloon's Verifica_Sucesso event below does the work and
        ' reports the result back.
        Balao_Confirmar_Gravar.Iniciar()
    End Sub

    Private Sub Balao_Confirmar_Gravar_Verifica_Sucesso(ByVal sender As System.Object, ByVal e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Confirmar_Gravar.Verifica_Sucesso
        ' Set to False first so every early exit, whether a refused permission or a caught error,
        ' reports failure to the balloon.
        e.Sucesso = False

        Dim Item_Focado As Object = B_Gravar
        ' Read before Gravar_Linha runs. An Ordem of 1 selects the "Incluir" log entry, and any
        ' other value selects "Alterar".
        Dim e_Insert As Boolean = (Controlador.Linha.Ordem = 1)

        ' Saving checks the inclusion right, even when the record is being altered.
        If Not (S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Config_Passos_Cobranca", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Inclusao, B_Gravar, "", True)) Then

            Exit Sub
        End If
        Try
            ' Any exception leaves e.Sucesso False, and no log entry is written.
            Controlador.Gravar_Linha()
            Dim Texto_Log As String = ""
            If e_Insert Then
                Texto_Log = "Adicionado passo de cobrança para o tipo " + Tipo.Text + "."
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro, S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Passos_De_Cobranca, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Incluir, Texto_Log)
            Else
                Texto_Log = "Alterado passo de cobrança do tipo " + Tipo.Text + "."
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro, S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Passos_De_Cobranca, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Alterar, Texto_Log)
            End If
            e.Sucesso = True

            ' Reloads after a successful save, which raises Busca_Completa_Concluida again and
            ' refreshes the balloon and the stored state.
            Controlador.Acha1()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Maps the missing field to the control that gets the error: the branch field, the
            ' type combo, the last row's combo, or the last row's configure button.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Item_Focado = Filial
                Case "Tipo"
                    Item_Focado = Tipo
                Case "Tipo Passo"
                    Item_Focado = Localiza_Objeto_Ultimo_Item(Of JaltaRioComboBox)("Combo_Tipo_Passo")
                    Mostra_Mensagem_Erro_Na_Combo(ex.Message)
                ' Any other field name means the last step's configuration is incomplete. This
                ' branch shows its own dialog and exits, so the generic error line below is never
                ' applied to a Button.
                Case Else
                    Item_Focado = Localiza_Objeto_Ultimo_Item(Of Button)("B_Configurar_Passo")
                    Mostra_Mensagem_Erro_Botao_Configuracao("Configure o último passo antes de continuar.")
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Configure o último passo antes de continuar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Item_Focado, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
            End Select

            ' Item_Focado is typed Object, so Mensagem_Erro is bound late and resolved on
            ' whichever control was chosen above.
            Item_Focado.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Item_Focado, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Adicionar_Passo, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    Private Sub B_Gravar_Desabilitou() Handles B_Gravar.IsEnabledChanged
        ' While a type is chosen and corporate mode is on, any attempt to disable B_Gravar is
        ' reversed at once. B_Limpar_Click clears Tipo before disabling the button so this guard
        ' lets the disable stand.
        If Tipo.SelectedIndex <> -1 Then
            If Not (B_Gravar.IsEnabled) AndAlso Ambiente.Seguranca.Habilita_Corporate Then
                B_Gravar.IsEnabled = True
            End If
        End If
    End Sub


    ' *******************************************************************************************
    ' EVENTOS DO TECLADO
    ' *******************************************************************************************
    Private Sub Tela_Passos_De_Cobranca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' O método que responde ao evento KeyDown primeiramente declara-se como tratando o evento, impedindo ações diferentes.
        ' A base é setar para e.handled = true e libera o tratamento de cada uma das teclas abaixo
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)                                                          ' Chama Ajuda

            Case Key.F2
                If B_Gravar.IsEnabled Then B_Gravar_Valida_Gravacao()                     ' Grava dados

            Case Key.F5
                If B_Limpar.IsEnabled Then B_Limpar_Click()                               ' Limpa a tela

            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()     ' Fecha o módulo

            Case Else
                ' Keys not listed are marked unhandled again so they keep routing to the focused
                ' control.
                e.Handled = False

        End Select

    End Sub

    '' *******************************************************************************************
    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        ' Clearing asks for confirmation only when there are unsaved changes; "Não" aborts.
        If Controlador.Modificado Then
            Dim Opcao_Dialogo As String
            Opcao_Dialogo = S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Existem alterações não gravadas. Deseja limpar assim mesmo?", B_Limpar, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Media)

            If Opcao_Dialogo = "Não" Then
                Exit Sub
            End If
        End If

        ' The balloon and its timer are stopped before clearing, so no pending tick hides a
        ' balloon that Limpar may show again.
        Esconde_Balao_Adicione_Passos()

        ' With SelectedIndex at -1, Tipo_SelectionChanged does nothing, and B_Gravar_Desabilitou
        ' accepts the disable on the last line.
        Tipo.SelectedIndex = -1
        Tipo.Focus()

        ' Modificado is reset explicitly after Limpar so the cleared state is not taken as an
        ' unsaved change.
        Controlador.Limpar()
        Controlador.Modificado = False

        B_Gravar.IsEnabled = False
    End Sub

    Private Sub Tipo_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Tipo.SelectionChanged
        ' Clearing the selection (-1) is ignored; only a real choice loads data.
        If Tipo.SelectedIndex <> -1 Then
            Dim Item_Focado As Object = Tipo

            Try
                ' Acha1 loads the steps for the selected type and branch. Its completion event
                ' drives the balloon and the state snapshot in Grupo_Busca_Completa_Concluida.
                Controlador.Acha1()

                ' The save button is enabled here only in corporate mode; without it, B_Gravar is
                ' left as it is.
                If Ambiente.Seguranca.Habilita_Corporate Then
                    B_Gravar.IsEnabled = True
                End If

            Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
                ' For a field name other than these two, Item_Focado stays on Tipo.
                Select Case ex.Nome_Campo
                    Case "Filial"
                        Item_Focado = Filial
                    Case "Tipo"
                        Item_Focado = Tipo
                End Select

                Item_Focado.Mensagem_Erro = ex.Message
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Item_Focado, Nothing, "", TextAlignment.Center, False, True, False)

            Catch ex As Exception
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Item_Focado, Nothing, "", TextAlignment.Center, False, True, False)
            End Try
        End If
    End Sub
    '' *******************************************************************************************
    '' FUNCOES DO FORMULARIO
    '' *******************************************************************************************
    Private Sub B_Mostrar_Click() Handles B_Mostrar.Click
        If Tipo.SelectedIndex = -1 Then

            Exit Sub
        Else
            Dim Item_Focado As Object = Tipo


        End If
    End Sub


    '' *******************************************************************************************
    Private Sub Grupo_Busca_Completa_Concluida() Handles _Controlador.Busca_Completa_Concluida

        ' Clona runs on every completed search, before the balloon decision.
        Controlador.Clona()

        ' An empty result prompts the user with the add-steps balloon, while a non-empty one hides
        ' it.
        If Controlador.Lista_Passos_Contagem = 0 Then
            Mostra_Balao_Adicione_Passos()
        Else
            Esconde_Balao_Adicione_Passos()
        End If

    End Sub


    Private Sub B_Ajuda_Configurar_Passos_Cobranca_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Configurar_Passos_Cobranca.MouseUp
        ' A new help popup is created only when none exists or the previous one is hidden, so
        ' repeated clicks do not stack popups.
        If Popup_Ajuda Is Nothing OrElse Popup_Ajuda.Situacao = JaltaRioPopup_Situacao.Oculto Then
            Popup_Ajuda = New Ajuda_Configurar_Passos_Cobranca
            Popup_Ajuda.Mostrar(Me, B_Ajuda_Configurar_Passos_Cobranca, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Holds the help popup between clicks so its Situacao can be checked.
    ''' </summary>
    Private Popup_Ajuda As Ajuda_Configurar_Passos_Cobranca

    Private Sub _Controlador_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _Controlador.PropertyChanged
        If e.PropertyName.ToLower = "modificado" Then
        End If

    End Sub

    Private Sub _Timer_Elapsed(ByVal sender As System.Object, ByVal e As Timers.ElapsedEventArgs) Handles _Timer.Elapsed

        ' Elapsed runs on a thread-pool thread, so the timer is stopped here and the UI work is
        ' sent to the Dispatcher.
        Dim Timer_Disparado As Timers.Timer = CType(sender, Timers.Timer)
        Timer_Disparado.Stop()

        ' Only the timer still current on the UI thread hides the balloon. Assigning to a
        ' WithEvents field detaches Elapsed from the old timer, so a tick already queued
        ' can't reach this handler again.
        Dispatcher.BeginInvoke(Sub()
                                   If _Timer Is Timer_Disparado Then
                                       Balao_Adicione_Passos.Ocultar(100, 0, Nothing, True)
                                       _Timer = Nothing
                                   End If
                               End Sub)
    End Sub

    Private Sub Mostra_Balao_Adicione_Passos()
        Balao_Adicione_Passos.Exibir(100, 0, Nothing, True)
        _Timer = New System.Timers.Timer
        ' In milliseconds: the balloon hides itself about 5 seconds after being shown, through
        ' _Timer_Elapsed.
        _Timer.Interval = 5000
        _Timer.Start()
    End Sub
    Private Sub Esconde_Balao_Adicione_Passos()
        Balao_Adicione_Passos.Ocultar(100, 0, Nothing, True)
        ' The timer exists only while the balloon is on screen; stopping it and setting it to
        ' Nothing also detaches its Elapsed handler, so the balloon stays hidden.
        If _Timer IsNot Nothing Then
            _Timer.Stop()
            _Timer = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Searches the visual tree of the last ListBoxItem in Lista_Passos for elements of the
    ''' requested type, then returns the first one whose Name matches, or Nothing when none does.
    ''' Because it walks the generated container, it only finds controls after WPF has created that
    ''' row.
    ''' </summary>
    Private Function Localiza_Objeto_Ultimo_Item(Of Tipo As FrameworkElement)(ByVal Nome As String) As Tipo
        Dim Objetos As List(Of Tipo) = (From T As Tipo In Arvore_Visual.Localiza_Visual_Children_Recursivo(CType(Lista_Passos.ItemContainerGenerator.ContainerFromIndex(Lista_Passos.Items.Count - 1), ListBoxItem), GetType(Tipo), Nothing)).ToList
        ' If several elements share the name, the first in the order returned by the recursive
        ' search wins.
        Localiza_Objeto_Ultimo_Item = (From Obj As Tipo In Objetos
                                       Where Obj.Name = Nome).FirstOrDefault

    End Function
End Class
