' Edits the list of fiscal documents referenced by a movement (Classe_Movimento), a WPF control
' bound to that controller, which holds the list, the line being edited and its supplier detail.
' The grid selection loads a line. The buttons start, save, remove or discard lines, and any
' failure from the controller comes back as a dialog that returns focus to the relevant control. A
' DirtyChecker created on Loaded tracks unsaved changes, enables Button_Gravar and guards actions
' that would drop edits. Searches for suppliers, exits and entries open in the containers given to
' the constructor. Their results are written back into the controller, and the control resizes
' around each search.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Enumeradores
Imports S9_Funcoes.Enumeradores
Imports S9_Excecao
Imports JaltaRioControls.JaltaRioControls
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Animacoes_AutoReverse
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports S9_Classes.Enumeradores
Imports S9_DirtyChecker
Imports S9_Classe_Dados.Validacoes
Imports JaltaRio_Funcoes
Imports S9_Funcoes.Validacoes
Imports System.Windows.Input
Imports S9_Classe_Dados.SQLs.SQL_Fincanceiro
Imports GrapeCity.ActiveReports
Imports S9_Classe_Dados.SQLs
Imports JaltaRioControls
Imports System.ComponentModel.DataAnnotations
Imports S9_Classe_Dados.Classe_Integracao
Imports S9_Classe_Dados.SQLs.SQL_Cli_For
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports S9_Classe_Dados.SQLs.SQL_Movimento_TEF
Imports DocumentFormat.OpenXml.Office2013.Word
Imports System.Data.Entity
Imports S9_Classe_Dados.Validacoes.Validacoes_Generica

Partial Public Class UC_Movimento_Documentos_Fiscais_Referenciadas

    ''' <summary>
    ''' Raised after a line is saved, either once the control has been hidden (Confirmar) or
    ''' straight after the save from Button_Gravar.
    ''' </summary>
    Public Event Confirmou()
    ''' <summary>
    ''' Raised once the hide animation started by Button_Cancelar ends; no dirty check or rollback
    ''' happens on that path.
    ''' </summary>
    Public Event Cancelou()
    ''' <summary>
    ''' Raised after Button_Voltar has rolled back pending changes, hidden the control and returned
    ''' focus to _Retorno_Foco.
    ''' </summary>
    Public Event Fechou()

    ''' <summary>
    ''' Created only in the Loaded handler, so every handler that touches it (Novo, Editar,
    ''' removals, searches, Voltar) relies on the control having loaded first.
    ''' </summary>
    Dim WithEvents _DChecker As DirtyChecker
    Public Property Controlador As Classe_Movimento
    ''' <summary>
    ''' Host grids handed to each Abrir_Selecao call, so the search screens open in the same place
    ''' as this control.
    ''' </summary>
    Dim WithEvents _Container As Grid
    Dim WithEvents _Container_Desabilitar As Grid
    ''' <summary>
    ''' Receives focus when the control is closed through Button_Voltar.
    ''' </summary>
    Dim _Retorno_Foco As Control
    ''' <summary>
    ''' Search screens are rebuilt on every button click; WithEvents keeps the Handles clauses below
    ''' attached to whichever instance is current.
    ''' </summary>
    Dim WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Dim WithEvents _Pesquisa_Saidas As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)
    Dim WithEvents _Pesquisa_Entradas As Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)

    ''' <summary>
    ''' Controlador becomes both the property and the DataContext, so the XAML bindings and the code
    ''' work on the same controller instance.
    ''' </summary>
    Public Sub New(ByVal Controlador As Classe_Movimento, ByVal Container As Grid, ByVal Container_Desabilitar As Grid, ByVal Retorno_Foco As Control)

        InitializeComponent()

        Me._Container = Container
        Me._Container_Desabilitar = Container_Desabilitar
        Me._Retorno_Foco = Retorno_Foco

        Me.Controlador = Controlador
        Me.DataContext = Controlador

        ' Only when the movement's operation is an exit is the situation combo locked and are the
        ' exit and entry searches made visible; otherwise those buttons keep their XAML
        ' visibility.
        If Controlador.Controlador_Operacoes.Linha.Entrada_Saida = Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Operacao.Saida) Then
            Me.Combo_Situacao.IsEnabled = False
            ' Adiciona as opções de busca
            Visibilidade.SetVisibilidade_Atual(Me.Button_Buscar_Saidas, Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Me.Button_Buscar_Entradas, Visibility.Visible)
        End If
    End Sub

    ''' <summary>
    ''' The save button's Valida_Gravacao flow comes here. The outcome is written back into e so the
    ''' button can cancel its own save when the line is refused.
    ''' </summary>
    Private Async Sub Gravar(ByVal e As Valida_GravacaoEventArgs)

        ' Validação de campos obrigatórios (tranca na Thread principal a espera da resposta)
        ' The last line is stored before Confirmou is raised; a refused line is shown as on Confirmar.
        Dim ok = Gravar_Linha_Validada(AddressOf Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Gravar_Ultima_Linha, False)

        ' Confirmou is raised here because Ocultar is False above, so Gravar_Linha_Validada does
        ' not raise it itself.
        If ok Then
            RaiseEvent Confirmou()
        End If

        ' Cancelar = True tells Button_Gravar the save failed; the dialog has already been shown
        ' by Gravar_Linha_Validada.
        e.Cancelar = Not ok

    End Sub

    ''' <summary>
    ''' Also called after every removal. The dirty check runs first, so answering no keeps the
    ''' current edit and no new line is started.
    ''' </summary>
    Private Sub Button_Novo_Click() Handles Button_Novo.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Exit Sub
        End If
        Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Nova_Linha()
        Me.Combo_Tipo_Documento.Focus()
    End Sub

    ''' <summary>
    ''' Also fired by every grid selection change, so clicking a row loads it for editing without
    ''' using the button.
    ''' </summary>
    Private Sub B_Editar_Click() Handles Button_Editar.Click

        If DataGrid_Notas.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Editar",
                                       "Selecione ao menos uma nota referenciada para Editar.",
                                       Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media,
                                       Retorno_Foco:=Button_Editar)
            Exit Sub
        End If

        ' Selecting several rows in the grid reaches this branch through SelectionChanged and
        ' shows this dialog.
        If DataGrid_Notas.SelectedItems.Count > 1 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Editar",
                                       "Selecione apenas uma nota referenciada para Editar.",
                                       Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media,
                                       Retorno_Foco:=Button_Editar)
            Exit Sub
        End If

        Dim Nota_Referencia = DirectCast(DataGrid_Notas.SelectedItem, View_Movimento_Documentos_Fiscais_Referenciados_V103)
        ' The checker is paused while Acha1 fills the form with the line whose Ordem matches the
        ' row, and Start then takes the loaded values as the new baseline, so loading a line does
        ' not count as an unsaved change.
        _DChecker.Pausado = True
        Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Acha1(Nota_Referencia.Ordem)
        _DChecker.Start()

    End Sub

    ''' <summary>
    ''' Removes every referenced document after confirmation, unless the movement's model 55
    ''' document already carries an authorization protocol.
    ''' </summary>
    Private Sub B_Remover_Todos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remover_Todos.Click

        Dim doc As Movimento_Documentos_Fiscais

        ' The lock applies only when a model "55" document exists and its Protocolo_Autorizacao is
        ' not blank; a blank or whitespace protocol still allows removal.
        If Me.Controlador.Controlador_Documentos_Fiscais.Tem_Documento("55") Then
            doc = Controlador.Controlador_Documentos_Fiscais.Resumo_Documento("55")
            If Not String.IsNullOrWhiteSpace(doc.Protocolo_Autorizacao) Then

                S9_Funcoes.Dialogo.Exibir(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Atenção",
                                          "Esta " & Controlador.Entrada_Saida_Minusculo & " já teve a NF-e autorizada e não será possível remover o documento referenciado.",
                                          Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media,
                                          Retorno_Foco:=Button_Remover_Todos)
                Exit Sub

            End If
        End If

        ' "Não" is passed as the default choice, so an accidental confirmation does not delete.
        Dim a = New S9_Funcoes.Dialogo(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Atenção", "Deseja realmente remover do banco de dados todas as notas referenciadas?",
                                       New String() {"Sim", "Não"},
                                       New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                       , "Não",, Retorno_Foco:=Button_Remover_Todos)


        ' Runs when the dialog closes; any choice other than "Não" goes on to delete.
        AddHandler a.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)

                                            If d.Botao_Selecionado = "Não" Then
                                                Exit Sub
                                            End If

                                            Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Remover_Todas_Notas()

                                            ' Restarting the checker resets the baseline after the
                                            ' deletion, so Button_Novo_Click below finds nothing
                                            ' unsaved and opens a blank line without prompting.
                                            _DChecker.Start()

                                            Button_Novo_Click()

                                            ' With the list now empty, the dialog hands focus to
                                            ' the document-type combo instead of the remove
                                            ' button, ready for a new entry.
                                            If Controlador.Controlador_Documentos_Fiscais_Referenciados.Lista.Count = 0 Then d.Retorno_Foco = Combo_Tipo_Documento


                                        End Sub

    End Sub

    ''' <summary>
    ''' Same flow as removing everything, but only for the rows selected in the grid.
    ''' </summary>
    Private Sub B_Remover_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remover.Click

        If DataGrid_Notas.SelectedItems.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Remover",
                                     "Selecione ao menos uma nota referenciada para remover.",
                                     Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media,
                                     Retorno_Foco:=Button_Remover)
            Exit Sub
        End If

        Dim doc As Movimento_Documentos_Fiscais

        ' Same authorization lock as the remove-all path: an authorized model 55 NF-e blocks any
        ' removal.
        If Me.Controlador.Controlador_Documentos_Fiscais.Tem_Documento("55") Then
            doc = Controlador.Controlador_Documentos_Fiscais.Resumo_Documento("55")
            If Not String.IsNullOrWhiteSpace(doc.Protocolo_Autorizacao) Then
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Atenção",
                                          "Esta " & Controlador.Entrada_Saida_Minusculo & " já teve a NF-e autorizada e não será possível remover o documento referenciado.",
                                          Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media,
                                          Retorno_Foco:=Button_Remover)
                Exit Sub
            End If
        End If
        Dim a = New S9_Funcoes.Dialogo(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Remover", "Deseja realmente remover do banco de dados a(s) nota(s) referenciada(s) selecionada(s)?",
                           New String() {"Sim", "Não"},
                           New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                           , "Não",, Retorno_Foco:=Button_Remover)
        AddHandler a.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)

                                            If d.Botao_Selecionado = "Não" Then
                                                Exit Sub
                                            End If

                                            ' Cast is a deferred LINQ query, so the grid's
                                            ' SelectedItems are read when Remover_Notas enumerates
                                            ' them, after the user has confirmed.
                                            Dim lista = DataGrid_Notas.SelectedItems.Cast(Of View_Movimento_Documentos_Fiscais_Referenciados_V103)

                                            Controlador.Controlador_Documentos_Fiscais_Referenciados.Remover_Notas(lista)

                                            ' Resets the baseline after the deletion so the
                                            ' following Button_Novo_Click does not ask about
                                            ' unsaved changes.
                                            _DChecker.Start()

                                            Button_Novo_Click()

                                            If Controlador.Controlador_Documentos_Fiscais_Referenciados.Lista.Count = 0 Then d.Retorno_Foco = Combo_Tipo_Documento

                                        End Sub
    End Sub

    ''' <summary>
    ''' Opens a supplier search with three layout templates, seeded with the text typed in the code
    ''' box.
    ''' </summary>
    Private Sub Fornecedor_Codigo_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Fornecedor_Codigo.Clicou_Lupa

        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                     New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                     "Estilo_Expander_Busca_Movimento",
                                                                                                     "Estilo_Borda_Externa_Movimento",
                                                                                                     "Nome",
                                                                                                     New CustomerSupplierSearchFilterView,
                                                                                                     , , , , , , , , , , , ,
                                                                                                     New Classe_Cli_For(False, False))

        AddHandler _Pesquisa_Fornecedor.Alterou_Template, AddressOf FornecedorTemplateAlterado

        ' Filters are cleared first and then every registration type except supplier is switched
        ' off, so the search lists suppliers only.
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Limpar_Propriedades()
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Cliente = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Comissionado = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Funcionario = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Outros = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Revendedor = False
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Fornecedor = True
        _Pesquisa_Fornecedor.Abrir_Selecao(Me._Container, Me._Container_Desabilitar, Me.Data_Emissao, Fornecedor_Codigo.Text, New Thickness(50, 50, 50, 50), Me.Fornecedor_Codigo)

    End Sub

    ''' <summary>
    ''' Switching to the full template turns on photo loading and searches again so the photos are
    ''' fetched for the results already shown.
    ''' </summary>
    Private Sub FornecedorTemplateAlterado(ByVal send As Object, ByVal Nome_Template As String)
        If Nome_Template = "Busca_Completa_CliFor" Then
            _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = True
            _Pesquisa_Fornecedor.Buscar_Clicou_Lupa()
        End If
    End Sub

    ''' <summary>
    ''' Copies the chosen supplier into the line's supplier detail; a cancelled search or an empty
    ''' selection leaves the current supplier untouched.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                                       ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        If Cancelado Then
            Exit Sub
        End If

        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        ' The internal id (Ordem) is the value stored, while Codigo and Nome are what the detail
        ' shows. Desabilita_Buscas is on while these are written and switched off again right
        ' after.
        Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Detalhe_Fornecedor.Desabilita_Buscas = True
        Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem
        Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
        Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
        Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Detalhe_Fornecedor.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' Opens a search of exit movements inside this control, first resizing the control to the
    ''' search screen's minimum size.
    ''' </summary>
    Private Sub Button_Buscar_Saidas_Click(sender As Object, e As RoutedEventArgs) Handles Button_Buscar_Saidas.Click

        ' The checker is told to force a reload before the search opens.
        _DChecker.Forcar_Carregar(True)

        ' Cria a tela de seção
        _Pesquisa_Saidas = New Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Saida_Tela_Saida, Tela_Movimento_Saida)("Saídas - Busca",
                                                                                                  New String() {"Busca_Simples_Movimento", "Busca_Completa_Movimento"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome",
                                                                                                  UserControl_Filtro:=New UC_Movimento_Busca_Filtro_Basico_Saida,
                                                                                                  UserControl_Expander_Cabecalho:=New UC_Movimento_Busca_Filtro_Cabecalho_Saida,
                                                                                                  Nome_Tela:="Movimento_Saida")

        ' Limits results to movements carrying NF-e, NFC-e or fiscal coupon documents.
        _Pesquisa_Saidas.Controlador.Controlador_Filtros.Somente_NFe_NFCe_Cupom_Fiscal = True

        ' May find no Window, or one that is not a JaltaRioJanela_Host; the TypeOf tests below are
        ' then False and only this control is resized.
        Dim Host = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me)

        ' The height and width animations run side by side. The host's width is set when the
        ' height animation ends and its height when the width animation ends, so the host has both
        ' only after both finish.
        Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Saidas.Altura_Minima, Terminou:=Sub()
                                                                                         Me.Height = _Pesquisa_Saidas.Altura_Minima
                                                                                         If TypeOf Host Is JaltaRioJanela_Host Then
                                                                                             Host.Width = _Pesquisa_Saidas.Largura_Minima
                                                                                         End If
                                                                                     End Sub)

        Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Saidas.Largura_Minima, Terminou:=Sub()
                                                                                          ' The search screen starts transparent after the
                                                                                          ' width animation, and only then is Abrir_Selecao
                                                                                          ' called, so it opens into the already-resized area.
                                                                                          _Pesquisa_Saidas.Opacity = 0
                                                                                          _Pesquisa_Saidas.Abrir_Selecao(Me._Container, Me._Container_Desabilitar, Me.Button_Gravar, , , Button_Buscar_Saidas, False, True, False, False)
                                                                                          Me.Width = _Pesquisa_Saidas.Largura_Minima
                                                                                          If TypeOf Host Is JaltaRioJanela_Host Then
                                                                                              Host.Height = _Pesquisa_Saidas.Altura_Minima
                                                                                          End If
                                                                                      End Sub)
    End Sub

    ''' <summary>
    ''' Mirror of the exit search for entry movements, with the same filter, resizing and opening
    ''' sequence.
    ''' </summary>
    Private Sub Button_Buscar_Entradas_Click(sender As Object, e As RoutedEventArgs) Handles Button_Buscar_Entradas.Click

        _DChecker.Forcar_Carregar(True)

        _Pesquisa_Entradas = New Tela_Busca_Simples(Of S9DbContext, Movimento, View_Movimento_Pesquisa, Classe_Movimento_Entrada_Tela_Entrada, Tela_Movimento_Entrada)("Entradas - Busca",
                                                                                                      New String() {"Busca_Simples_Movimento", "Busca_Completa_Movimento"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome",
                                                                                                      UserControl_Filtro:=New UC_Movimento_Busca_Filtro_Basico_Entrada,
                                                                                                      UserControl_Expander_Cabecalho:=New UC_Movimento_Busca_Filtro_Cabecalho_Entrada,
                                                                                                      Nome_Tela:="Movimento_Entrada")

        _Pesquisa_Entradas.Controlador.Controlador_Filtros.Somente_NFe_NFCe_Cupom_Fiscal = True

        Dim Host = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me)

        Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Entradas.Altura_Minima, Terminou:=Sub()
                                                                                           Me.Height = _Pesquisa_Entradas.Altura_Minima
                                                                                           If TypeOf Host Is JaltaRioJanela_Host Then
                                                                                               Host.Width = _Pesquisa_Entradas.Largura_Minima
                                                                                           End If
                                                                                       End Sub)

        Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Entradas.Largura_Minima, Terminou:=Sub()
                                                                                            _Pesquisa_Entradas.Opacity = 0
                                                                                            _Pesquisa_Entradas.Abrir_Selecao(Me._Container, Me._Container_Desabilitar, Me.Button_Gravar, , , Button_Buscar_Entradas, False, True, False, False)
                                                                                            Me.Width = _Pesquisa_Entradas.Largura_Minima
                                                                                            If TypeOf Host Is JaltaRioJanela_Host Then
                                                                                                Host.Height = _Pesquisa_Entradas.Altura_Minima
                                                                                            End If
                                                                                        End Sub)

    End Sub

    ''' <summary>
    ''' On the full template the results are laid out in a wrap panel and the list is refreshed. Any
    ''' other template switches back to a stacked panel, or leaves the panel as it is if that
    ''' resource is not found.
    ''' </summary>
    Private Sub _Pesquisa_Saidas_Alterou_Template(ByVal Sender As Object, ByVal Nome_Template As String) Handles _Pesquisa_Saidas.Alterou_Template

        If Nome_Template = "Busca_Completa_Movimento" Then
            ' Reseta_7_Segundos is called on the search's Buscar before the layout is switched.
            _Pesquisa_Saidas.Buscar.Reseta_7_Segundos()

            Dim Panel As ItemsPanelTemplate = Me._Pesquisa_Saidas.FindResource("ItemsPanel_WrapPanel")

            If Panel IsNot Nothing Then
                _Pesquisa_Saidas.ListBox_Busca.ItemsPanel = Panel
            End If

            ' The editable list is started only when the list box has no source yet, so the
            ' default view refreshed below has a collection to refresh.
            If _Pesquisa_Saidas.ListBox_Busca.ItemsSource Is Nothing Then
                Me._Pesquisa_Saidas.Controlador.Inicia_Lista_Editavel()
            End If
            _Pesquisa_Saidas.Usar_Wrap_Panel = True

            CollectionViewSource.GetDefaultView(_Pesquisa_Saidas.ListBox_Busca.ItemsSource).Refresh()

        Else

            Dim Panel As ItemsPanelTemplate = Me._Pesquisa_Saidas.FindResource("ItemsPanel_Stack")

            If Panel Is Nothing Then
                Exit Sub
            End If

            _Pesquisa_Saidas.ListBox_Busca.ItemsPanel = Panel

        End If

    End Sub

    ''' <summary>
    ''' Same template handling as the exit search, applied to the entry search screen.
    ''' </summary>
    Private Sub _Pesquisa_Entrada_Alterou_Template(ByVal Sender As Object, ByVal Nome_Template As String) Handles _Pesquisa_Entradas.Alterou_Template
        If Nome_Template = "Busca_Completa_Movimento" Then

            _Pesquisa_Entradas.Buscar.Reseta_7_Segundos()

            Dim Panel As ItemsPanelTemplate = Me._Pesquisa_Entradas.FindResource("ItemsPanel_WrapPanel")

            If Panel IsNot Nothing Then
                _Pesquisa_Entradas.ListBox_Busca.ItemsPanel = Panel
            End If

            If _Pesquisa_Entradas.ListBox_Busca.ItemsSource Is Nothing Then
                Me._Pesquisa_Entradas.Controlador.Inicia_Lista_Editavel()
            End If
            _Pesquisa_Entradas.Usar_Wrap_Panel = True

            CollectionViewSource.GetDefaultView(_Pesquisa_Entradas.ListBox_Busca.ItemsSource).Refresh()

        Else

            Dim Panel As ItemsPanelTemplate = Me._Pesquisa_Entradas.FindResource("ItemsPanel_Stack")

            If Panel Is Nothing Then
                Exit Sub
            End If

            _Pesquisa_Entradas.ListBox_Busca.ItemsPanel = Panel

        End If
    End Sub

    ''' <summary>
    ''' Shared by both movement searches. The control always shrinks back to the root grid's minimum
    ''' size, even on cancel, and only a real selection fills the line.
    ''' </summary>
    Private Sub _Pesquisa_Saidas_Pesquisa_Entradas_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As View_Movimento_Pesquisa) Handles _Pesquisa_Saidas.Terminou_Pesquisa, _Pesquisa_Entradas.Terminou_Pesquisa
        Animar_Altura(Me, Me.ActualHeight, Tela_Raiz_NF_Ref.MinHeight, Nothing, 100, 0,
                      Sub()
                          Me.Height = Tela_Raiz_NF_Ref.MinHeight
                      End Sub, True)

        Animar_Largura(Me, Me.ActualWidth, Tela_Raiz_NF_Ref.MinWidth, Nothing, 100, 0,
                       Sub()
                           Me.Width = Tela_Raiz_NF_Ref.MinWidth
                       End Sub, True)

        ' The resize above runs whether the search was cancelled or not; only the filling of the
        ' document below depends on the outcome.
        If Not Cancelado Then

            If Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If

            Dim msg As String = ""
            ' Focus returns to Voltar after an error, except for an NF-e that is not authorized.
            Dim Ctrl As Control = Button_Voltar

            Try
                ' Both exit and entry selections go through the same fill method on the
                ' referenced-documents controller.
                Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Preenche_Documento_Fiscal_Atraves_Saida(Entidade_Selecionada)

            Catch ex As Excecoes.Validacao.Campo_Incorreto
                ' An unauthorized NF-e sends focus to the exit search button, even when the entry
                ' search was used.
                If ex.Nome_Campo = "NF-e não Autorizada" Then
                    Ctrl = Button_Buscar_Saidas
                End If
                msg = ex.Message
            Catch ex As Exception
                msg = ex.Message
            End Try

            ' A dialog appears only if an exception carried a message; a successful fill leaves
            ' msg empty.
            If Not String.IsNullOrEmpty(msg) Then
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Atenção",
                                          msg,
                                          Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media,
                                          Retorno_Foco:=Ctrl)
            End If

        End If

    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled exactly while the checker reports unsaved changes.
        Me.Button_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Confirmar saves the line being edited and, on success, hides the control before raising
    ''' Confirmou.
    ''' </summary>
    Private Sub Button_Confirmar_Click() Handles Button_Confirmar.Click
        Gravar_Linha_Validada(Sub() Controlador.Controlador_Documentos_Fiscais_Referenciados.Gravar_Linha(True), True)
    End Sub

    ''' <summary>
    ''' Runs the save (Gravacao), and with Ocultar hides the screen after it; a refused line shows its
    ''' message, with its box marked, and False is returned.
    ''' </summary>
    Private Function Gravar_Linha_Validada(Gravacao As Action, Ocultar As Boolean) As Boolean
        Dim msg As String = ""
        Dim Ctrl As Control = Button_Gravar
        Try
            ' Any exception from the save lands in one of the Catch blocks below, so the line is
            ' never treated as saved after an error.
            Gravacao()

            ' The control is hidden only after a successful save, and Confirmou waits for the end
            ' of the hide animation.
            If Ocultar Then Ocultar_Tela(Me, , , True,
                    Terminou:=Sub()
                                  RaiseEvent Confirmou()
                              End Sub)
            Return True
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Maps the field name from the exception to the control that shows the error. "Tipo
            ' Doc. Ref." and "Tipo Documento" both point at the same combo.
            Select Case ex.Nome_Campo
                Case "Tipo Doc. Ref."
                    Ctrl = Combo_Tipo_Documento
                    Combo_Tipo_Documento.Mensagem_Erro = ex.Message

                Case "Tipo Documento"
                    Ctrl = Combo_Tipo_Documento
                    Combo_Tipo_Documento.Mensagem_Erro = ex.Message

                Case "Chave NF-e"
                    Ctrl = Chave_NFe_NFCe
                    Chave_NFe_NFCe.Mensagem_Erro = ex.Message

                Case "Modelo"
                    Ctrl = Combo_Modelo
                    Combo_Modelo.Mensagem_Erro = ex.Message

                Case "Série"
                    Ctrl = Serie
                    Serie.Mensagem_Erro = ex.Message

                Case "Núm. Documento"
                    Ctrl = Num_Documento
                    Num_Documento.Mensagem_Erro = ex.Message

                Case "Emissão"
                    Ctrl = Combo_Emissao
                    Combo_Emissao.Mensagem_Erro = ex.Message

                Case "Data de Emissão"
                    Ctrl = Data_Emissao
                    Data_Emissao.Mensagem_Erro = ex.Message

                Case "Série ECF"
                    Ctrl = Serie_ECF
                    Serie_ECF.Mensagem_Erro = ex.Message

                Case "Sequêncial ECF"
                    Ctrl = Num_ECF
                    Num_ECF.Mensagem_Erro = ex.Message

                Case "Fornecedor"
                    Ctrl = Fornecedor_Codigo
                    Fornecedor_Codigo.Mensagem_Erro = ex.Message

            End Select
            msg = ex.Message

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' Of the incorrect-value errors, only the NF-e key is tied to a control; any other
            ' sends focus back to Button_Gravar with just the dialog.
            If ex.Nome_Campo = "Chave NF-e" Then
                Ctrl = Chave_NFe_NFCe
                Chave_NFe_NFCe.Mensagem_Erro = ex.Message
            End If
            msg = ex.Message

        Catch ex As Exception
            msg = ex.Message

        End Try

        ' Reached only after an exception, because the success path has already returned True.
        S9_Funcoes.Dialogo.Exibir(Tela_Raiz_NF_Ref, Tela_Em_Si_NF_Ref, "Atenção",
                                  msg,
                                  Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Media,
                                  Retorno_Foco:=Ctrl)
        Return False

    End Function

    Private Sub Button_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao
        Gravar(e)
    End Sub

    Private Sub Button_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Cancelar.Click
        ' Closes without a dirty check or Cancela_Alteracoes, unlike Voltar, and raises Cancelou
        ' once hidden.
        Ocultar_Tela(Me, , , True,
                     Terminou:=Sub()
                                   RaiseEvent Cancelou()
                               End Sub)
    End Sub

    ''' <summary>
    ''' Asks before discarding unsaved changes; only after confirmation are the changes rolled back
    ''' and the control closed.
    ''' </summary>
    Private Sub Button_Voltar_Dados_NFSe_Click() Handles Button_Voltar.Click

        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Exit Sub
        End If

        Me.Controlador.Controlador_Documentos_Fiscais_Referenciados.Cancela_Alteracoes()

        Ocultar_Tela(Me, , , True,
                     Terminou:=Sub()
                                   ' Focus is restored to the caller's control before Fechou is
                                   ' raised, so a handler of that event sees the focus already
                                   ' returned.
                                   _Retorno_Foco.Focus()
                                   RaiseEvent Fechou()
                               End Sub)

    End Sub

    ''' <summary>
    ''' F2 saves and Escape goes back. Both keys are marked handled even when the target button is
    ''' disabled, so they never reach the parent; any other key passes through.
    ''' </summary>
    Private Sub UC_Movimento_NFe_Referenciada_Ajuste_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case Key.F2
                ' When Button_Gravar is not visible, F2 falls back to Confirmar, which saves and
                ' closes.
                If Button_Gravar.Visibility = Visibility.Visible Then
                    If Button_Gravar.IsEnabled Then
                        Button_Gravar.Focus()
                        Button_Gravar.Gravar()
                    End If
                Else
                    If Button_Confirmar.IsEnabled Then
                        Button_Confirmar.Focus()
                        Button_Confirmar_Click()
                    End If
                End If

            Case Key.Escape

                If Button_Voltar.IsEnabled Then
                    Button_Voltar.Focus()
                    Button_Voltar_Dados_NFSe_Click()
                End If

            Case Else
                e.Handled = False

        End Select


    End Sub

    ''' <summary>
    ''' WPF can raise Loaded more than once for the same control. The Static flag makes sure the
    ''' DirtyChecker is created and started only the first time.
    ''' </summary>
    Private Sub UC_Movimento_NFe_Referenciada_Ajuste_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Static _layoutInitialized As Boolean = False

        If _layoutInitialized Then Exit Sub

        _layoutInitialized = True


        Me._DChecker = New DirtyChecker
        ' The checker watches everything inside the root grid, and Start records the current
        ' values as the clean state.
        _DChecker.Container = Me.Tela_Raiz_NF_Ref
        _DChecker.Start()

        ' Moves keyboard focus to the next focusable element in the control.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    ''' <summary>
    ''' Series, document number and ECF sequence accept digits only. The first typed character is
    ''' checked, and the input is blocked when Verifica_Tecla_Integer returns an empty string.
    ''' </summary>
    Private Sub Serie_Numero_PreviewTextInput(ByVal sender As Object, ByVal e As TextCompositionEventArgs) Handles Num_ECF.PreviewTextInput, Serie.PreviewTextInput, Num_Documento.PreviewTextInput
        If Verifica_Tecla_Integer(CChar(e.Text)) = "" Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Clearing the selection is ignored. Any other change loads the selected row through
    ''' B_Editar_Click, including its one-row-only check.
    ''' </summary>
    Private Sub DataGrid_Notas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Notas.SelectionChanged
        If DataGrid_Notas.SelectedItem Is Nothing Then
            Exit Sub
        End If

        B_Editar_Click()

    End Sub

End Class
