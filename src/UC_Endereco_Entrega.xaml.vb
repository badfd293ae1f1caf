' Edits the delivery part of a movement: address type, CEP lookup, carrier chosen through search
' screens, and the freight chosen from a list of transports. Configurar must run first, because it
' stores the parent screen and its delivery controller, and every handler reads both; dialogs and
' child screens open inside the parent's Grid_Raiz and Grid_Em_Si. Choices made in the search
' screens, the freight grid or the row buttons go into the controller's Detalhe_Transportadora and
' Valor_Frete_Selecionado. Confirmar_Frete and the save balloon then write them through
' Gravar_Dados_Movimento. Pesquisas_Concluidas from the controller and the CEP screen's events
' come back here to reselect a grid row or fill the address fields.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports JaltaRio_Boletos
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Recursos

Partial Public Class DeliveryAddressView
    ''' <summary>
    ''' Parent screen set by Configurar; it stays Nothing until then, so any handler that runs
    ''' earlier fails on it.
    ''' </summary>
    Private _Tela_Pai As ITela_Movimento

    Private _Editando As Boolean

    Sub New()
        InitializeComponent()

        ' The handler is on the grid rather than on each button, so a click from a button inside
        ' any row bubbles up to B_Confirmar_Frete_Click, including rows created after this line
        ' runs.
        Me.Grid_Transportes.AddHandler(Primitives.ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf B_Confirmar_Frete_Click))
    End Sub

    ''' <summary>
    ''' Call this once before the control is used; the controller is taken from the parent's
    ''' movement controller rather than created here.
    ''' </summary>
    Public Sub Configurar(Tela_Pai As ITela_Movimento)
        _Tela_Pai = Tela_Pai

        ' Assigning to the WithEvents field attaches Controlador_Pesquisas_Concluidas to this
        ' controller and detaches it from any previous one.
        _Controlador_Movimento_Entrega = _Tela_Pai.Controlador_Movimento.Controlador_Movimento_Entrega
    End Sub

    ''' <summary>
    ''' A new instance is created on each lupa click; reassigning the WithEvents field moves the
    ''' Fechou_Tela and Concluiu_Pesquisa_Cep handlers to the newest screen.
    ''' </summary>
    Private WithEvents _UC_CEP As UC_CEP

    Private WithEvents _Controlador_Movimento_Entrega As Classe_Movimento_Entrega

    ''' <summary>
    ''' Setting this replaces the controller and rewires its events, but _Tela_Pai and the
    ''' controller it holds stay as they were.
    ''' </summary>
    Public Property Controlador_Movimento_Entrega() As Classe_Movimento_Entrega
        Get
            Return _Controlador_Movimento_Entrega
        End Get
        Set(value As Classe_Movimento_Entrega)
            _Controlador_Movimento_Entrega = value
        End Set
    End Property


    ''' <summary>
    ''' Builds a fresh combo list from the Tipos_Endereco_Entrega enumeration on every read.
    ''' </summary>
    Public ReadOnly Property Tipos_Endereco() As Lista_Combo
        Get
            Return Ex_Enumeradores.Listar(Of Tipos_Endereco_Entrega)(GetType(Tipos_Endereco_Entrega))
        End Get
    End Property

#Region "Cliente_Fornecedor"
    ' Instância um novo UC de busca.  Irá executar a busca de "Nome" assim que o texto for alterado.
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Each click builds a new search screen with three layouts; reassigning the WithEvents field
    ''' means Terminou_Pesquisa is handled only for the latest screen.
    ''' </summary>
    Private Sub B_Selecionar_Cli_For_Click(sender As Object, e As RoutedEventArgs) _
        Handles B_Selecionar_Cli_For.Click
        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For,
                                                   Tela_Cli_For)("Clientes e Fornecedores - Busca",
                                                                 {"Busca_Simples_CliFor",
                                                                  "Busca_Media_CliFor",
                                                                  "Busca_Completa_CliFor"
                                                                 },
                                                                 "Estilo_Expander_Busca_Movimento",
                                                                 "Estilo_Borda_Externa_Movimento",
                                                                 "Nome",
                                                                 New CustomerSupplierSearchFilterView(),
                                                                 Nothing, Nothing, False, False, Nothing, "",
                                                                 "Últimos Acessados", , , , , ,
                                                                 New Classe_Cli_For_Movimento()
                                                                )

        ' Cria um novo Controlador de Filtro e define que será ele apenas, já que os filtros não serão integrados.
        _Pesquisa_Cli_For.Controlador.Criar_Controlador_Filtros(True,
                                                                Ex_Enumeradores.Ler_Codigo(_Tela_Pai.Tipo_Tela).ToString _
                                                                & "_Cli_For")

        ' The photo search is switched on only for the complete layout and is updated each time
        ' the user changes template.
        AddHandler _Pesquisa_Cli_For.Alterou_Template,
            Sub(send, Nome_Template) _
                _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

        ' The template event fires only on changes, so the starting layout has to set the photo
        ' flag here.
        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (_Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor")

        _Pesquisa_Cli_For.Abrir_Selecao(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, B_Selecionar, "", New Thickness(30, 45, 30, 45), B_Selecionar_Cli_For, False, True, False, True, True)
    End Sub

    Private WithEvents _Dialogo_Cadastrar_Transportadora_Atraves_Cli_For As Dialogo

    ''' <summary>
    ''' Any button other than "Não" goes on to the carrier registration step for the
    ''' client/supplier.
    ''' </summary>
    Private Sub _Dialogo_Cadastrar_Transportadora_Atraves_Cli_For_Dialogo_Concluido(ByVal Dialogo As Dialogo, ByVal e As Dialogo_Concluido_EventArgs) _
        Handles _Dialogo_Cadastrar_Transportadora_Atraves_Cli_For.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        ' Parametros_Adicionais carries the entity that was passed when the dialog was built in
        ' _Pesquisa_Cli_For_Terminou_Pesquisa.
        Cadastrar_Transportadora_Atraves_Cli_For(CType(e.Parametros_Adicionais, View_Cli_For_Movimento).Ordem)

    End Sub

    ''' <summary>
    ''' Runs without being awaited by its caller; when the controller's check returns text, that
    ''' text is shown in a dialog and nothing else is done.
    ''' </summary>
    Private Async Sub Cadastrar_Transportadora_Atraves_Cli_For(Ordem_Cli_For As Integer)

        Dim Erro As String = Await _Controlador_Movimento_Entrega.Buscar_Transportadora_Erro(Ordem_Cli_For)

        If String.IsNullOrEmpty(Erro) = False Then

            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, "Atenção", Erro, Nothing, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , , Tamanhos_Dialogo_Modal.Minimo)

            Return
        End If
    End Sub


    ''' <summary>
    ''' After a client/supplier is picked, its linked carrier becomes the delivery's carrier, or the
    ''' user is asked whether to register one.
    ''' </summary>
    Private Sub _Pesquisa_Cli_For_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Cli_For_Movimento) _
        Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        If Cancelado = True Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' A result of 0 means no carrier is linked to the chosen client/supplier's Ordem.
        Dim Ordem_Transportadora As Integer = _Controlador_Movimento_Entrega.Existe_Transportadora_Atraves_Cli_For(Entidade_Selecionada.Ordem)

        If Ordem_Transportadora = 0 Then

            ' Assigned to the WithEvents field so that its Dialogo_Concluido reaches the handler
            ' above; "Não" is the default button, and the entity goes along so its Ordem can be
            ' read back.
            _Dialogo_Cadastrar_Transportadora_Atraves_Cli_For = New Dialogo(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, "Atenção", "Não existe uma transportadora vinculada com este Cliente/Fornecedor, deseja cadastrar uma nova transportadora?", New String() {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não", , Entidade_Selecionada, B_Selecionar)
        Else
            ' Setting Valor_Salvar is how a carrier is chosen on the detail.
            _Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar = Ordem_Transportadora
        End If

    End Sub

    ''' <summary>
    ''' Copies the carrier linked to the movement's current client/supplier row, whatever its value,
    ''' including when none is linked.
    ''' </summary>
    Private Sub B_Utilizar_Transportadora_Cli_For_Click(sender As Object, e As RoutedEventArgs) _
        Handles B_Utilizar_Transportadora_Cli_For.Click

        _Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar _
            = _Controlador_Movimento_Entrega.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Transportadora

    End Sub

#End Region

#Region "Grid"

    ''' <summary>
    ''' Raised by the balloon started in B_Gravar_Click. The delivery line is saved before the
    ''' movement data, so if Gravar_Linha throws, the movement data is not written. The exception
    ''' type decides which control shows the message and gets focus.
    ''' </summary>
    Private Sub Balao_Gravar_Verifica_Sucesso(ByVal sender As Object, ByVal e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) _
        Handles Balao_Gravar.Verifica_Sucesso

        Dim Mensagem_Erro As String = ""

        ' Define o campo que recebera o foco no Tratamentos de Erro (onde será executado o erro-de-campo-não-preenchido)
        Dim Campo As FrameworkElement = B_Gravar

        Try
            _Controlador_Movimento_Entrega.Gravar_Linha()

            _Controlador_Movimento_Entrega.Gravar_Dados_Movimento()

            e.Sucesso = True

            '1º Tratamento de Erro: Campo não Preenchido
        Catch ex As Campo_Obrigatorio_Branco
            Mensagem_Erro = ex.Message

            ' Nome_Campo must match one of these labels exactly; any other name leaves only the
            ' dialog, with focus on B_Gravar.
            Select Case ex.Nome_Campo
                Case "Pago Por"
                    Pago_Por.Mensagem_Erro = ex.Message
                    Campo = Pago_Por
                Case "UF"
                    Combo_UF.Mensagem_Erro = ex.Message
                    Campo = Combo_UF
                Case "Data da Entrega"
                    ' The cast is needed to reach Mensagem_Erro on the date field.
                    CType(Data_Promessa, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = ex.Message
                    Campo = Data_Promessa
                Case "Placa"
                    Placa_Veiculo.Mensagem_Erro = ex.Message
                    Campo = Placa_Veiculo
                Case "Transportadora"
                    Busca_Transportadora_Frete.Mensagem_Erro = ex.Message
                    Campo = Busca_Transportadora_Frete
            End Select

            '2º Tratamento de Erro: Campo Inválido
        Catch ex As Campo_Incorreto
            Mensagem_Erro = ex.Message

            Select Case ex.Nome_Campo
                Case "Limpar Frete"
                    Campo = B_Limpar
            End Select


            '3º Tratamento de Erro: Erro Genérico
        Catch ex As Exception
            Mensagem_Erro = ex.Message
        End Try

        ' Exibe uma mensagem padrão para Erros.
        If String.IsNullOrEmpty(Mensagem_Erro) = False Then
            'Exibe uma mensagem com o erro.
            e.Sucesso = False

            ' Reports failure to the balloon and shows the message; Campo is the control chosen in
            ' the catch blocks above, or B_Gravar by default.
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, "Atenção", Mensagem_Erro, , , , , Tamanhos_Dialogo_Modal.Minimo, , Campo)

        End If

    End Sub

    ''' <summary>
    ''' The saving work happens in Balao_Gravar_Verifica_Sucesso, which the balloon raises.
    ''' </summary>
    Private Sub B_Gravar_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
        Handles B_Gravar.Click

        ' É verificado o Balão-de-Aviso, mas pelo evento do Click.
        Balao_Gravar.Iniciar()
    End Sub

    ''' <summary>
    ''' Confirms the carrier typed or searched as the delivery's freight, using the value currently
    ''' selected.
    ''' </summary>
    Private Sub B_Confirma_Transportadora_Click(sender As Object, e As RoutedEventArgs) _
        Handles B_Confirma_Transportadora.Click

        ' Nothing in Valor_Salvar means no carrier was chosen yet, so nothing is confirmed.
        If _Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar Is Nothing Then
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, "Atenção", "Selecione um transporte antes de continuar.", , , , , Tamanhos_Dialogo_Modal.Minimo, , B_Selecionar)

        Else
            ' Ordem is not set on this object, so Confirmar_Frete takes the carrier's Ordem_Frete
            ' as the delivery's freight.
            Dim Frete_Selecionado = New View_Frete_Simples
            Frete_Selecionado.Tipo_Transporte = Ex_Enumeradores.Ler_Codigo(Tipo_Transporte.Transportadora)
            Frete_Selecionado.Valor_Frete = _Controlador_Movimento_Entrega.Valor_Frete_Selecionado
            Frete_Selecionado.Codigo_Frete = _Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Chave
            Frete_Selecionado.Ordem_Frete = _Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar
            Frete_Selecionado.Nome = _Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Detalhe

            Confirmar_Frete(Frete_Selecionado)
        End If


    End Sub

    Private Sub Combo_Endereco_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) _
        Handles Combo_Endereco.SelectionChanged

        ' Carrega a Descrição ao Selecionar um item do Combo.  O codigo foi dividio para acelerar a selecao.
        If Combo_Endereco.SelectedIndex = -1 Then Exit Sub

        If Combo_Endereco.SelectedItem Is Nothing Then Exit Sub

        ' Only a real change is written back, so choosing the same type again does not recompute
        ' the freight. For example, if Linha holds type 1 and an item with code 2 is chosen,
        ' UpdateSource writes 2 into Linha and Atualiza_Endereco recalculates.
        If _Tela_Pai.Controlador_Movimento.Controlador_Movimento_Entrega.Linha.Tipo_Endereco <> Combo_Endereco.SelectedItem.Codigo Then

            ' Atualiza o Campo
            Combo_Endereco.GetBindingExpression(Primitives.Selector.SelectedValueProperty).UpdateSource()
            ' Atualiza o Valor do Frete
            _Controlador_Movimento_Entrega.Atualiza_Endereco()
        End If

    End Sub

    ''' <summary>
    ''' Clears the freight through the controller and then empties the address combo; errors are
    ''' reported the same way as when saving.
    ''' </summary>
    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) _
        Handles B_Limpar.Click
        Dim Mensagem_Erro As String = ""

        ' Define o campo que receberá o foco no Tratamentos de Erro (onde será executado o erro-de-campo-não-preenchido)
        Dim Campo As FrameworkElement = B_Gravar

        Try
            _Controlador_Movimento_Entrega.Limpa_Frete()
            ' With SelectedIndex -1, the SelectionChanged handler exits at its first check, so no
            ' address update runs after the clear.
            Combo_Endereco.SelectedIndex = -1


            '2º Tratamento de Erro: Campo Inválido
        Catch ex As Campo_Incorreto
            Mensagem_Erro = ex.Message

            Select Case ex.Nome_Campo
                Case "Limpar Frete"
                    Campo = B_Limpar
            End Select


            '3º Tratamento de Erro: Erro Genérico
        Catch ex As Exception
            Mensagem_Erro = ex.Message
        End Try

        ' Exibe uma mensagem padrão para Erros.
        If String.IsNullOrEmpty(Mensagem_Erro) = False Then
            'Exibe uma mensagem com o erro.
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, "Atenção", Mensagem_Erro, , , , , Tamanhos_Dialogo_Modal.Minimo, , Campo)

        End If
    End Sub

    ''' <summary>
    ''' Volumes can only be edited on a movement that already exists, so a new line gets a warning
    ''' instead.
    ''' </summary>
    Private Sub B_Volumes_Click(sender As Object, e As RoutedEventArgs) _
        Handles B_Volumes.Click

        If _Tela_Pai.Controlador_Movimento.Linha_Nova = True Then
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, Tela_Em_Si, "Atenção",
                   "Encontre ou grave uma " & _Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & ".", ,
                   , , , Tamanhos_Dialogo_Modal.Minimo, , B_Volumes)
        Else
            Dim Tela As New UC_Endereco_Entrega_Volumes

            AddHandler Tela.Fechou, Sub()
                                        B_Volumes.Focus()
                                    End Sub

            ' The volumes screen works on the same delivery controller, so its changes are seen
            ' here without copying.
            Tela.Controlador_Movimento_Entrega = _Controlador_Movimento_Entrega

            Exibir_Tela(Tela, _Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si,
                        True, 300, 0,,,, True, Tela.B_Voltar)
        End If

    End Sub

    ''' <summary>
    ''' Reselects the confirmed transport after the controller reloads its searches; an Ordem of 0
    ''' or less means there is nothing to reselect.
    ''' </summary>
    Private Sub Controlador_Pesquisas_Concluidas() _
        Handles _Controlador_Movimento_Entrega.Pesquisas_Concluidas
        If _Controlador_Movimento_Entrega.Transporte_Selecionado_Ordem <= 0 Then Exit Sub

        ' Queued on the dispatcher so the selection runs on the UI thread after work already
        ' queued, such as the grid taking its new items.
        Me.Dispatcher.BeginInvoke(Sub()
                                      ' Setting SelectedItem raises
                                      ' Grid_Transportes_SelectionChanged, which copies that row's
                                      ' carrier and value into the controller.
                                      Grid_Transportes.SelectedItem = _Controlador_Movimento_Entrega.Transporte_Selecionado
                                  End Sub)
    End Sub

    ''' <summary>
    ''' The freight document screen needs a saved movement, since it is opened with the movement's
    ''' Ordem.
    ''' </summary>
    Private Sub B_Conhecimento_Click() _
        Handles B_Conhecimento.Click

        If _Tela_Pai.Controlador_Movimento.Linha_Nova = True Then
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, "Atenção",
                   "Encontre ou grave uma " & _Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & ".", ,
                   , , , Tamanhos_Dialogo_Modal.Minimo, , B_Conhecimento)
        Else

            Dim Tela_Entrega_Conhecimento = New UC_Entrega_Conhecimento_Frete(_Tela_Pai.Controlador_Movimento.Linha.Ordem)

            AddHandler Tela_Entrega_Conhecimento.Fechou, Sub()
                                                             B_Conhecimento.Focus()
                                                         End Sub

            Exibir_Tela(Tela_Entrega_Conhecimento, _Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si,
                        True, 300, 0)
        End If
    End Sub

#End Region

#Region "Transportadora"

    Private WithEvents _Pesquisa_Transportadora As Tela_Busca_Simples(Of S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)

    ''' <summary>
    ''' Opens the carrier search with the text already typed in the field as its starting query.
    ''' </summary>
    Private Sub Busca_Transportadora_Frete_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) _
        Handles Busca_Transportadora_Frete.Clicou_Lupa

        _Pesquisa_Transportadora = New Tela_Busca_Simples(Of S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)("Transportadoras - Busca",
                                                                                                                                                                    {"Busca_Simples_Transporte"},
                                                                                                                             "Estilo_Expander_Busca_Movimento",
                                                                                                                             "Estilo_Borda_Externa_Movimento",
                                                                                                                              "Nome",
                                                                                                                              New UC_Frete_Busca_Filtro_Transportadora(),
                                                                                                                              Nothing, Nothing, False, False, Nothing, "",
                                                                                                                             "Últimos Acessados", , , , , ,
                                                                                                                             New Classe_Frete_Transportadora(False)
                                                                                                                             )
        _Pesquisa_Transportadora.Abrir_Selecao(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, Busca_Transportadora_Frete, Busca_Transportadora_Frete.Text, New Thickness, Busca_Transportadora_Frete, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' On cancel or an empty selection the current carrier is left unchanged.
    ''' </summary>
    Private Sub _Pesquisa_Transportadora_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Frete_Transportadora_Busca) _
        Handles _Pesquisa_Transportadora.Terminou_Pesquisa

        If Cancelado = True OrElse Entidade_Selecionada Is Nothing Then Exit Sub


        Dim Detalhe_Transporte = _Controlador_Movimento_Entrega.Detalhe_Transportadora

        Detalhe_Transporte.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub
#End Region

    ''' <summary>
    ''' Keeps the carrier detail and the selected value in step with the grid row; with no row
    ''' selected, both are reset and the value becomes 0.
    ''' </summary>
    Private Sub Grid_Transportes_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) _
        Handles Grid_Transportes.SelectionChanged

        Dim Detalhe_Transportador = _Controlador_Movimento_Entrega.Detalhe_Transportadora

        If Grid_Transportes.SelectedItem Is Nothing Then

            Detalhe_Transportador.Inicializar()
            _Controlador_Movimento_Entrega.Valor_Frete_Selecionado = 0

        Else
            Dim Item As View_Frete_Simples = CType(Grid_Transportes.SelectedItem, View_Frete_Simples)

            ' Pega os Dados da Transportadora Selecionada
            Detalhe_Transportador.Desabilita_Buscas = True

            ' Desabilita_Buscas is set before these three writes and cleared after them, so that
            ' the detail does not start lookups while it is only partly filled.
            Detalhe_Transportador.Valor_Salvar = Item.Ordem_Frete
            Detalhe_Transportador.Valor_Chave = Item.Codigo_Frete
            Detalhe_Transportador.Valor_Detalhe = Item.Nome

            ' Turned back on so that later typing in the detail searches again.
            Detalhe_Transportador.Desabilita_Buscas = False

            ' Define o valor.
            _Controlador_Movimento_Entrega.Valor_Frete_Selecionado = Item.Valor_Frete

        End If

    End Sub


#Region "Busca CEP"

    ''' <summary>
    ''' Each lupa click opens a new CEP screen with the field's current text as the search.
    ''' </summary>
    Private Sub CEP_Clicou_Lupa() _
        Handles Text_CEP.Clicou_Lupa

        _UC_CEP = New UC_CEP(Ambiente.Estilo_Borda_Fundo_Modulos.Escuro)

        ' The frame style comes from this control's resources, so it matches the movement screens.
        _UC_CEP.Borda_Externa.Style = CType(Me.Resources("Estilo_Borda_Externa_Movimento"), Style)

        _UC_CEP.Exibir_Tela_Cep(_Tela_Pai.Grid_Raiz, _Tela_Pai.Grid_Em_Si, Text_CEP, Text_CEP.Text)

    End Sub

    ''' <summary>
    ''' When the CEP screen closes, focus moves on to the street field.
    ''' </summary>
    Private Sub _UC_CEP_Fechou_Tela() Handles _UC_CEP.Fechou_Tela
        Text_Endereco.Focus()
    End Sub

    Private Sub UC_CEP_Concluiu_Pesquisa(Cep_Value As Logradouros_Detalhe) _
       Handles _UC_CEP.Concluiu_Pesquisa_Cep

        ' The result is written straight into the delivery line, not into the text boxes. Left
        ' keeps at most 50 characters of the street; for example, a 60-character value keeps its
        ' first 50 and a 30-character one is unchanged.
        _Controlador_Movimento_Entrega.Linha.CEP = Cep_Value.Cep
        _Controlador_Movimento_Entrega.Linha.Endereco = Left(Cep_Value.Tipo_Endereco, 50)
        _Controlador_Movimento_Entrega.Linha.Bairro = Cep_Value.Bairro
        _Controlador_Movimento_Entrega.Linha.Cidade = Cep_Value.Cidade
        _Controlador_Movimento_Entrega.Linha.Estado = Cep_Value.Estado

        ' After the address is filled in, the house number is the next field to type.
        Text_Numero.Focus()
    End Sub
#End Region

    ''' <summary>
    ''' Called for every button click bubbling out of the grid; only clicks whose original source is
    ''' a JaltaRioButton confirm a freight.
    ''' </summary>
    Private Sub B_Confirmar_Frete_Click(sender As Object, e As RoutedEventArgs)

        If Not TypeOf e.OriginalSource Is JaltaRioControls.JaltaRioButton Then Exit Sub

        Dim Frete_Selecionado As View_Frete_Simples

        ' Walks up the visual tree from the clicked button to the list item of its row.
        Dim Item_Lista As JaltaRioControls.JaltaRioListBoxItem = Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioListBoxItem)(CType(e.OriginalSource, JaltaRioControls.JaltaRioButton), Nothing)

        ' Selecting the row first lets SelectionChanged load the row's carrier and value before
        ' the freight is confirmed.
        Item_Lista.IsSelected = True

        ' The row's DataContext is the freight shown on it.
        Frete_Selecionado = CType(Item_Lista.DataContext, View_Frete_Simples)

        Confirmar_Frete(Frete_Selecionado)
    End Sub

    ''' <summary>
    ''' Makes the freight chosen (from the list or the carrier confirmed) the delivery's: its transport,
    ''' carrier and value, and puts the value in the movement.
    ''' </summary>
    Private Sub Confirmar_Frete(Frete_Selecionado As View_Frete_Simples)
        _Controlador_Movimento_Entrega.Transporte_Selecionado = Frete_Selecionado
        ' A carrier confirmed by its own button comes with its key as Ordem_Frete only: the carrier is the delivery's freight.
        If _Controlador_Movimento_Entrega.Linha IsNot Nothing Then _Controlador_Movimento_Entrega.Linha.Ordem_Frete = If(Frete_Selecionado.Ordem = 0, Frete_Selecionado.Ordem_Frete, Frete_Selecionado.Ordem)
        ' Only freights of the carrier type update the carrier detail; other transport types leave
        ' it as it was.
        If Frete_Selecionado.Tipo_Transporte = Ex_Enumeradores.Ler_Codigo(Tipo_Transporte.Transportadora) Then _Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Salvar = Frete_Selecionado.Ordem_Frete
        _Controlador_Movimento_Entrega.Valor_Frete_Selecionado = Frete_Selecionado.Valor_Frete
        ' Writes the movement data right away, so confirming a freight does not wait for the save
        ' button.
        _Controlador_Movimento_Entrega.Gravar_Dados_Movimento()
    End Sub

End Class
