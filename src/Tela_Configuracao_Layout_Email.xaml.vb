Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports System.Drawing.Printing
Imports S9_Ambiente
Imports System.Printing
Imports S9_Recursos
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Sync_Classes
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Classe_Dados_JaltaRio_LINQ
Imports S9_Excecao.Excecoes
Imports S9_Email

Public Class Tela_Configuracao_Layout_Email
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Overrides all three permission flags to True, so whatever the base class would decide from
    ''' its constructor arguments is ignored.
    ''' </summary>
    Public Class Permissoes_Email_Temporaria
        Inherits Permissoes_Email
        Sub New()
            MyBase.New("", 0)
        End Sub
        Public Overrides ReadOnly Property PERMITE_ALTERAR_CABECALHO As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property PERMITE_ALTERAR_EMAIL As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property PERMITE_ENVIAR_EMAIL As Boolean
            Get
                Return True
            End Get
        End Property
    End Class
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Tela_Configuracao_Layout_Email
    Private WithEvents _Tela_Layout As UC_Configuracao_Layout_Novo

    Public Property Abriu_Sem_Tela_Busca As Boolean = False

    ''' <summary>
    ''' When False, saving skips the permission, edition and log steps, and dirty tracking no longer
    ''' switches B_Gravar (see _DChecker_DirtyChanged). Gravar_Linha still runs and receives this
    ''' flag.
    ''' </summary>
    Public Property Pode_Gravar_Layout As Boolean = True

    Private WithEvents _DChecker As New DirtyChecker

    Private _Controlador As Classe_Configuracoes_Email_Layout

    Public ReadOnly Property Controlador As Classe_Configuracoes_Email_Layout
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Configuracoes_Email_Layout
            Return _Controlador
        End Get
    End Property

    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    Private _Configurando As Boolean
    Private _Espera_Circular As Espera_Circular
    Private _Gravar_Fecha As Boolean = False
    Private Controlador_Permissoes As New Classe_Configuracoes_Email_Layout_Permissoes
    Private _Editando As Boolean = False

    Private AjudaCabecalho1Popup As UC_Ajuda_Cab_1
    Private AjudaCabecalho2Popup As UC_Ajuda_Cab_2

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Controlador
        ' The kinds of e-mail, after a blank first entry (Valor 0: no kind chosen).
        Dim Tipos As New Lista_Combo From {New Enum_Combo(0, "", "", Nothing)}
        Tipos.AddRange(Ex_Enumeradores.Listar(Of Enumerador.Tipo_Tela_Email)(Nothing))
        Combo_Tela.IEnum_ItemsSource = Tipos
        ' Only changes inside Grid_Conteudo count as dirty. Child screens opened later are added
        ' through Ler_Container.
        _DChecker.Container = Grid_Conteudo
    End Sub
    Public Sub Editar_Layout(Tipo As Enumerador.Tipo_Tela_Email, Optional Ordem_Layout As Integer = 0)
        Editar(Tipo)
        Controlador.Setar_Linha(Ordem_Layout)
        ' The kind box shows the layout's kind and the list its layouts, where Loaded chooses this one.
        Combo_Tela.SelectedValue = Controlador.Linha.Codigo_Configuracao
        Carrega_Configuracoes_Tela()
        _Auto_Seleciona_Layout = Ordem_Layout
        Setar_Foco(Ordem_Layout)

    End Sub
    Public Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True,
                   Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False)

        Controlador.Setar_Linha(Valor_Localizar, Usar_Ordem, True, Nothing)

        ' Ordem 0 marks an unsaved row, the same test that picks Inserir over Alterar when saving,
        ' so focus moves only when a stored layout was found.
        If Controlador.Linha.Ordem > 0 Then
            Setar_Foco(Procura_Codigo)
        End If
        Return
    End Sub

    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0,
                          Optional Ignorar_Foco As Boolean = False, Optional Limpar_Tela As Boolean = True) As Boolean
        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then
                Return False
            End If
        End If

        ' The checker is paused only on this path and restarted at the end of the method. This
        ' keeps the resets below from marking the screen dirty, and Start takes the cleared screen
        ' as the new clean baseline.
        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            Dim item As Enum_Combo = DirectCast(Combo_Tela.SelectedItem, Enum_Combo)
            If Not item Is Nothing Then

                Controlador.Nova_Linha(item.Valor)

                ' The system fields are reloaded only when the selected type's Codigo differs from
                ' the new row's Codigo_Configuracao. Otherwise only the values in the list are
                ' cleared.
                If Not item.Codigo = Controlador.Linha.Codigo_Configuracao Then
                    Controlador.Carrega_Campos_Do_Sistema(item.Valor)
                Else
                    Controlador.Limpar_Valores_Lista()
                End If
            End If

        End If

        If Limpar_Tela Then
            ' Changing this index raises Combo_Tela_SelectionChanged, which reloads the layout
            ' list once the screen has loaded.
            Combo_Tela.SelectedIndex = 0
        End If

        ' Index 0 is the blank placeholder with Ordem 0 that Carrega_Configuracoes_Tela inserts.
        ' The selection handler exits when that Ordem equals the current row's, so this line does
        ' not call Novo again.
        Combo_Configuracoes.SelectedIndex = 0

        Expander_Cabecalho1.IsExpanded = False
        Expander_Cabecalho2.IsExpanded = False
        Expander_Rodape.IsExpanded = False

        Limpa_Mensagens_Erro(Me)
        B_Gravar.Ocultar_Gravado()

        If Novo_Codigo = 0 Then
            _DChecker.Start()
        End If

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        Return True

    End Function

    Public Sub Setar_Foco(Optional Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False)
        ' Valor_Localizar is not used here. The method only moves focus to the next element.
        If Ignorar_Foco Then Exit Sub

        Me.MoveFocus(New Input.TraversalRequest(FocusNavigationDirection.Next))

    End Sub
    ''' <summary>
    ''' Embedded mode, used by another screen. With Novo_Registro False the screen becomes a
    ''' "Prosseguir" step: nothing is checked or logged, and the host receives the layout through
    ''' Gravar_Layout.
    ''' </summary>
    Public Sub Exibir_Sem_Tela_Busca(Container As Grid, Container_Desabilitar As Grid, Optional Novo_Registro As Boolean = False,
                                     Optional Mostrar_Fechar As Boolean = True,
                                     Optional Botao_Voltar As Boolean = False, Optional Gravar_Fecha As Boolean = False,
                                     Optional Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum)

        Me.Abriu_Sem_Tela_Busca = True
        Me.Pode_Gravar_Layout = Novo_Registro
        Me.DataContext = Controlador
        _Gravar_Fecha = Gravar_Fecha
        Botoes_Controle_Tela.Mostrar_Chanfro = False
        Botoes_Controle_Tela.Mostra_Fechar = Mostrar_Fechar
        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Botoes_Controle_Tela.Mostra_Minimizar = False
        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False


        If Botao_Voltar Then
            B_Voltar.Visibility = Windows.Visibility.Visible
        End If
        ' The style key is the enum member's name, so every Estilo_Borda_Fundo_Modulos value needs
        ' a matching key in Bordas_Shapes.xaml.
        Dim st As Object = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Ex_Enumeradores.Ler_Nome(Borda_Fundo_Modulo))

        BordaExterna_Configuracoes.Style = DirectCast(st, Style)

        If Not Borda_Fundo_Modulo = Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum Then
            Faixa_Configuracoes.Visibility = Windows.Visibility.Collapsed
            Faixa_Movimento.Visibility = Windows.Visibility.Visible
        End If
        B_Apagar.Visibility = Windows.Visibility.Collapsed
        B_Gravar.Margin = New Thickness(0, 0, 4, 0)
        Me.MinHeight = 500
        Me.MinWidth = 880
        Me.Padding = New Thickness(5)
        ' The screen is shown and a new row is created only when both containers are supplied.
        ' With either one missing, Novo is not called, even when Novo_Registro is True.
        If (Not Container Is Nothing) And (Not Container_Desabilitar Is Nothing) Then
            Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, , 200)

            If Novo_Registro Then
                Novo(False, 0)
            End If
        End If

        If Not Novo_Registro Then
            Me.B_Novo.Visibility = Windows.Visibility.Collapsed
            Me.B_Gravar.Content = "Prosseguir"
            ' Enabled up front because DirtyChanged is ignored in this mode, and the XAML starts
            ' the button disabled.
            B_Gravar.IsEnabled = True
            Me.MoveFocus(New Input.TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub


    ''' <summary>
    ''' Loads the dictionary from its pack URI on every call.
    ''' </summary>
    Private Function Dicionario_Recursos(url As String, item As String) As Object
        Dim uri As New Uri(url, UriKind.Relative)
        Dim resourceDictionary = DirectCast(Application.LoadComponent(uri), ResourceDictionary)
        Dim obj As Object = New Object
        obj = resourceDictionary(item)
        Return obj

    End Function
    Public Event Gravar_Layout(Layout As Configuracoes_Email_Layout, Tela_Filha As Boolean)
    Public Event Fechou_Tela()
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, 300, , , Sub()
                                                       RaiseEvent Fechou_Tela()
                                                   End Sub)
    End Sub

    ''' <summary>A host that opened the screen over itself (Exibir_Sem_Tela_Busca) takes it away on going back.</summary>
    Public Sub Efetuar_Voltar()
        Modulo_Animacoes.Ocultar_TelaFilha(Me, 300, 0,, Animacoes.Tipo_Animacao.RemoveUsingLayout)
    End Sub


    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        ' A new popup is created only when none exists or the last one was closed, so repeated
        ' clicks do not stack popups.
        If AjudaCabecalho1Popup Is Nothing OrElse AjudaCabecalho1Popup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            AjudaCabecalho1Popup = New UC_Ajuda_Cab_1
            AjudaCabecalho1Popup.Mostrar(Me, Button_Cab_1, Nothing)
        End If
    End Sub

    Private Sub Button_Cab_2_Click(sender As Object, e As RoutedEventArgs) Handles Button_Cab_2.Click
        If AjudaCabecalho2Popup Is Nothing OrElse AjudaCabecalho2Popup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            AjudaCabecalho2Popup = New UC_Ajuda_Cab_2
            AjudaCabecalho2Popup.Mostrar(Me, Button_Cab_2, Nothing)
        End If
    End Sub


    Private Sub Combo_Tela_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Tela.SelectionChanged
        ' Selection changes raised while the screen is still being built are ignored until Loaded
        ' has run.
        If Not _Tela_Carregada Then Exit Sub
        Carrega_Configuracoes_Tela()
    End Sub


    Private Sub Combo_Configuracoes_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Configuracoes.SelectionChanged
        If Not _Tela_Carregada Then Exit Sub
        If Combo_Configuracoes.SelectedItem Is Nothing Then Exit Sub
        Dim Layout As S9_Classe_Dados.Configuracoes_Email_Layout = DirectCast(Combo_Configuracoes.SelectedItem, Configuracoes_Email_Layout)
        ' Re-selecting the current row does nothing. This also stops re-entry when Novo resets the
        ' combo.
        If Layout.Ordem = Controlador.Linha.Ordem Then Exit Sub
        ' Ordem 0 is the placeholder entry, so picking it starts a new layout after confirming
        ' that pending changes may be discarded.
        If Layout.Ordem = 0 Then
            Novo(True)
        Else
            Editar(Layout.Ordem, True)
        End If
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        Novo(True)
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' The permission is checked before the confirmation dialog, so an unauthorized user never
        ' sees it.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Configuracoes_Layout_Email", Classe_Segurancas.Tipo_Funcao.Apagar, B_Apagar,, True) Then Exit Sub

        Dim Dialogo_Apagar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False,
                            "Não", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
        AddHandler Dialogo_Apagar.Dialogo_Concluido, Sub(d, args)
                                                         ' Any button other than "Não" goes on to delete.
                                                         If d.Botao_Selecionado = "Não" Then
                                                             B_Apagar.Focus()
                                                             Exit Sub
                                                         End If

                                                         Try
                                                             ' Built before Apagar_Linha, so the text reflects
                                                             ' the row as it was before deletion.
                                                             Dim descricao_linha As String = Controlador.Linha.Ordem & " - " & Combo_Tela.Text & " " & Controlador.Linha.Nome_Configuracao
                                                             Controlador.Apagar_Linha()

                                                             Grava_Log("Apagou registro: " & descricao_linha, Funcoes_Util_Dados.Tipo_Log.Excluir)
                                                             ' Restarting the baseline first keeps Novo(True)
                                                             ' from asking to discard changes to the row that was
                                                             ' just deleted.
                                                             _DChecker.Start()
                                                             B_Novo_Click()

                                                         Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False,
                                                                    , Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar)

                                                         Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                             ' This exception type is shown through
                                                             ' Mensagem_Geral instead of Message.
                                                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, , , False,
                                                                    , Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar)
                                                         Catch ex As Exception
                                                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False,
                                                                    , Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar)
                                                         End Try


                                                     End Sub
    End Sub

    ''' <summary>
    ''' Called when a child layout screen closes. Focus goes to Assunto for a stored row, otherwise
    ''' back to the add button. Start then takes the current values as clean.
    ''' </summary>
    Public Sub Remover_Tela_Novo_Layout()
        Modulo_Animacoes.Ocultar_Tela(_Tela_Layout, 300, , , Sub()
                                                                 If Controlador.Linha.Ordem > 0 Then
                                                                     Assunto.Focus()
                                                                 Else
                                                                     B_Adicionar_Configuracao.Focus()
                                                                 End If
                                                             End Sub)
        _Tela_Layout = Nothing

        _DChecker.Start()

    End Sub


    Public Sub Dispara_Gravou_Layout(Optional Tela_Filha As Boolean = False)
        RaiseEvent Gravar_Layout(Controlador.Linha, Tela_Filha)
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' In embedded "Prosseguir" mode the button stays as Exibir_Sem_Tela_Busca set it.
        If Abriu_Sem_Tela_Busca AndAlso Not Me.Pode_Gravar_Layout Then Exit Sub

        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells B_Gravar that the save failed.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        If Pode_Gravar_Layout Then
            If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
            "Configuracoes_Layout_Email", If(Controlador.Linha.Ordem = 0, Classe_Segurancas.Tipo_Funcao.Inserir, Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar,, True) Then

                e.Ocorreu_Erro = True
                Exit Sub
            End If
        End If

        Try
            ' The detailed log applies only to rows that already exist, since a new row has no
            ' earlier values to compare.
            Dim _Registrar_Log_Detalhado As Boolean = (Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0)

            Dim Log_Detalhado As New S9_Utilitarios_Dados.Log_Detalhado
            If Pode_Gravar_Layout Then

                If Not Controlador.Linha.Ordem = 0 Then

                    ' The per-type permission applies only when a non-superuser edits a stored
                    ' row. Inserts rely on the Inserir check above.
                    If Not Ambiente.Usuario_Atual.Instancia.Superusuario Then

                        Dim Acao_Permissao As String = ""

                        Select Case CType(Combo_Tela.SelectedItem, Enum_Combo).Valor
                            Case Enumerador.Tipo_Tela_Email.Vendas
                                Acao_Permissao = "CONFIG_LAYOUT_EMAIL_EDITAR_VENDAS"

                            Case Enumerador.Tipo_Tela_Email.Entradas
                                Acao_Permissao = "CONFIG_LAYOUT_EMAIL_EDITAR_ENTRADAS"


                            Case Enumerador.Tipo_Tela_Email.Cotacao_Compra
                                Acao_Permissao = "CONFIG_LAYOUT_EMAIL_EDITAR_COTACAO_COMPRAS"


                            Case Enumerador.Tipo_Tela_Email.NFe
                                Acao_Permissao = "CONFIG_LAYOUT_EMAIL_EDITAR_NFE"


                            Case Enumerador.Tipo_Tela_Email.NFCe
                                Acao_Permissao = "CONFIG_LAYOUT_EMAIL_EDITAR_NFCE"


                            Case Enumerador.Tipo_Tela_Email.Pedido_Compra
                                Acao_Permissao = "CONFIG_LAYOUT_EMAIL_EDITAR_PEDIDOS_COMPRA"

                            Case Enumerador.Tipo_Tela_Email.Cobranca
                                Acao_Permissao = "CONFIG_LAYOUT_EMAIL_EDITAR_COBRANCA"
                            Case Enumerador.Tipo_Tela_Email.Documentos_Financeiros
                                Acao_Permissao = "CONFIG_LAYOUT_EMAIL_EDITAR_DOCS"

                        End Select

                        ' The exception thrown here is caught by the general handler below, shown
                        ' in a dialog, and stops the save before Gravar_Linha.
                        Dim Permissoes As New S9_Classes.Permissoes("Configuracao_Layout_Email", Ambiente.Usuario_Atual.Instancia.Ordem, Acao_Permissao)
                        If Not Permissoes.Valor_Boolean(Acao_Permissao) Then
                            Throw New Exception("O funcionário '" &
                                                Ambiente.Usuario_Atual.Instancia.Apelido &
                                                "' não pode alterar o layout de '" & Combo_Tela.Text & "'.")
                        End If
                    End If
                End If

                ' Types whose enumerator additional flag is True cannot be saved while the
                ' Standard edition is running.
                If Ex_Enumeradores.Ler_Adicional(Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Tipo_Tela_Email, String)(Controlador.Linha.Codigo_Configuracao, False)) = True And
                    S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Standard Then
                    Throw New Exception("O envio de email da tela '" & Ex_Enumeradores.Ler_Nome(Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Enumerador.Tipo_Tela_Email, String)(Controlador.Linha.Codigo_Configuracao, False)) & "' é exclusivo das versões Corporate / Corporate Plus.")
                End If


                ' Taken before Gravar_Linha, so the change tracker still holds the values loaded
                ' before the edit.
                If _Registrar_Log_Detalhado Then
                    Log_Detalhado.Registrar_Valores_Antigos(Of Configuracoes_Email_Layout)(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)
                End If

            End If


            Controlador.Gravar_Linha(Pode_Gravar_Layout)

            If Pode_Gravar_Layout Then

                If _Registrar_Log_Detalhado Then
                    Dim Lista As New List(Of Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                    Lista.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Assunto", .Nome_Campo_Apresentar = "Assunto"})
                    Lista.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome_Configuracao", .Nome_Campo_Apresentar = "Nome da Configuração"})
                    ' Only Assunto and Nome_Configuracao are compared. Changes to headers and
                    ' footer are not itemized in the detailed log.
                    Log_Detalhado.Gravar_Log_Detalhado(Modulo_Log.Configuracoes, Tela_Enum, Lista, " Registro " & Controlador.Linha.Codigo_Configuracao)
                End If

                ' Read after Gravar_Linha, unlike the delete path, which reads before
                ' Apagar_Linha.
                Dim Descricao_Linha As String = Controlador.Linha.Ordem & " - " & Combo_Tela.Text & " " & Controlador.Linha.Nome_Configuracao

                Me.Grava_Log("Gravou registro: " & Descricao_Linha, Funcoes_Util_Dados.Tipo_Log.Gravou)

            End If

            If Abriu_Sem_Tela_Busca Then
                Me.Dispara_Gravou_Layout()
            End If
            ' When the screen stays open, restarting the checker makes the saved values the new
            ' clean baseline.
            If _Gravar_Fecha Then
                Modulo_Animacoes.Ocultar_Tela(Me, 300)
            Else
                _DChecker.Start()
            End If

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Dim ctrl As Object = B_Gravar
            ' Maps the required field's name to the control that shows the error. Unmatched names
            ' fall back to B_Gravar. Because ctrl is Object, Mensagem_Erro is late-bound, so every
            ' target must expose it.
            Select Case ex.Nome_Campo
                Case "Tela"
                    ctrl = Combo_Tela

                Case "Nome"
                    ctrl = Combo_Configuracoes
                Case "Assunto"
                    ctrl = Assunto
            End Select

            ctrl.Mensagem_Erro = ex.Message

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False, , Tamanhos_Dialogo_Modal.Medio, Nothing, ctrl)

        Catch ex As Classe_Dados_JaltaRio_LINQ.Falha_Gravacao
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False,
                 , Tamanhos_Dialogo_Modal.Medio, Nothing, B_Gravar)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , False,
                   , Tamanhos_Dialogo_Modal.Medio, Nothing, B_Gravar)
        End Try
    End Sub

    Private Sub Tela_Configuracao_Layout_Email_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' Pre-set to True. Only keys that are not listed fall through to Case Else and stay
        ' unhandled.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.F2
                ' F2 and F5 respect the button's enabled state, just as a click would.
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If

            Case Key.F5
                If B_Novo.IsEnabled Then
                    B_Novo.Focus()
                    B_Novo_Click()
                End If

            Case Key.Escape
                ' Goes through Fechar, so Antes_Fechar still gets its chance to cancel.
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Read only once, at the first Loaded, then reset to 0.
    ''' </summary>
    Private _Auto_Seleciona_Layout = 0

    Private Sub Tela_Configuracao_Layout_Email_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF raises Loaded again whenever the element is reattached, so the one-time setup is
        ' guarded.
        If _Tela_Carregada Then Exit Sub
        _Tela_Carregada = True
        _DChecker.Start()
        Setar_Foco()


        If _Auto_Seleciona_Layout > 0 Then
            ' Matched against Ordem through SelectedValuePath.
            Combo_Configuracoes.SelectedValue = _Auto_Seleciona_Layout
            _Auto_Seleciona_Layout = 0
        End If
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Normal mode asks before discarding changes. Embedded mode always cancels the normal
        ' close, animates out and raises Fechou_Tela without that prompt.
        If Not Abriu_Sem_Tela_Busca Then
            e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
        Else
            e.Cancelar = True
            Modulo_Animacoes.Ocultar_Tela(Me, 300, , , Sub()
                                                           RaiseEvent Fechou_Tela()
                                                       End Sub)

        End If

    End Sub

    Private Sub B_Adicionar_Nova_Configuracao_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Configuracao.Click
        ' Index 0 counts as no screen type chosen.
        If Combo_Tela.SelectedIndex <= 0 Then
            Dim Mens As String = "O campo 'Tela' deve ser preenchido."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mens, , , False, , Tamanhos_Dialogo_Modal.Medio, , Combo_Tela)

            Combo_Tela.Mensagem_Erro = Mens
            Exit Sub
        End If
        _Tela_Layout = New UC_Configuracao_Layout_Novo
        _Tela_Layout.Borda_Externa.Style = BordaExterna_Configuracoes.Style
        _Tela_Layout.Tela_Pai = Me
        Dim item As Enum_Combo = DirectCast(Combo_Tela.SelectedItem, Enum_Combo)
        Controlador.Carrega_Campos_Do_Sistema(item.Valor)
        Controlador.Nova_Linha(item.Valor)
        Controlador.Carrega_Campos_Do_Sistema(item.Valor)

        ' The child's controls are registered with the checker only once it is shown, so its edits
        ' count as dirty.
        Modulo_Animacoes.Exibir_Tela(_Tela_Layout, Tela_Raiz, Tela_Em_Si,,,,, New Animacoes.Opacidade_CallBack(
      Sub()
          Me.DChecker.Ler_Container(_Tela_Layout)
      End Sub))

    End Sub

    Private Sub B_Editar_Configuracao_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Configuracao.Click
        _Tela_Layout = New UC_Configuracao_Layout_Novo
        _Tela_Layout.Borda_Externa.Style = BordaExterna_Configuracoes.Style
        _Tela_Layout.Tela_Pai = Me

        Modulo_Animacoes.Exibir_Tela(_Tela_Layout, Tela_Raiz, Tela_Em_Si,,,,, New Animacoes.Opacidade_CallBack(
       Sub()
           Me.DChecker.Ler_Container(_Tela_Layout)
       End Sub))
    End Sub

    Private Sub Carrega_Configuracoes_Tela()

        Dim _Espera_Circular = New Espera_Circular

        Dim combo_enum As Enum_Combo = DirectCast(Combo_Tela.SelectedItem, Enum_Combo)
        ' Valor 0 means no type is chosen, so no search runs.
        If combo_enum.Valor = 0 Then
            Controlador.Inicia_Lista_Nao_Editavel(Of Configuracoes_Email_Layout)()

        Else
            Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si)
            ' Clearing the selection before Pesquisar replaces the list keeps the selection
            ' handler from acting on a stale item.
            Combo_Configuracoes.SelectedIndex = -1
            Controlador.Pesquisar(combo_enum.Valor)

            ' Placeholder with Ordem 0. Choosing it starts a new layout.
            Controlador.Lista.Insert(0, New Configuracoes_Email_Layout)
            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, , , Sub()
                                                                         If Controlador.Lista IsNot Nothing AndAlso Controlador.Lista.Count > 0 Then
                                                                             If Combo_Configuracoes.IsEnabled And B_Adicionar_Configuracao.Visibility = Windows.Visibility.Visible Then
                                                                                 B_Adicionar_Configuracao.Focus()
                                                                             ElseIf Combo_Configuracoes.IsEnabled Then
                                                                                 Combo_Configuracoes.Focus()
                                                                             Else
                                                                                 Me.MoveFocus(New Input.TraversalRequest(FocusNavigationDirection.Next))
                                                                             End If
                                                                         Else
                                                                             B_Adicionar_Configuracao.Focus()
                                                                         End If
                                                                     End Sub)
            _Espera_Circular = Nothing
        End If


    End Sub

    Private _Tela_Carregada = False

    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Gravar_Log(Modulo_Log.Configuracoes, _Tela_Enum,
                               Tipo, 0, Descricao, Controlador.Linha.Ordem, 0, "", Ambiente.Filial_Atual.Instancia.Ordem)

    End Sub

    Private Sub Borda_Campos_Mostrar_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Borda_Campos_Mostrar.MouseDown
        _Tela_Layout = New UC_Configuracao_Layout_Novo
        _Tela_Layout.Borda_Externa.Style = BordaExterna_Configuracoes.Style
        _Tela_Layout.Tela_Pai = Me


        ' Opened from the field list with the name inputs hidden.
        _Tela_Layout.Nome.Visibility = Windows.Visibility.Collapsed
        _Tela_Layout.Block_Nome.Visibility = Windows.Visibility.Collapsed

        Modulo_Animacoes.Exibir_Tela(_Tela_Layout, Tela_Raiz, Tela_Em_Si,,,,, New Animacoes.Opacidade_CallBack(
       Sub()
           Me.DChecker.Ler_Container(_Tela_Layout)
       End Sub))

    End Sub

End Class
