Imports System.ComponentModel
Imports JaltaRio_Funcoes.Arvore_Logica
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Input
Imports TXTextControl

''' <summary>
''' Panel that collects installment data and delegates launch, removal and price-table splits to the
''' parent's installment controller.
''' </summary>
Public Class InstallmentScreen
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Resolved lazily because the logical parent is only reachable once the control is in the
    ''' tree. A Nothing result is not cached, so the lookup runs again on the next access.
    ''' </summary>
    Private _Tela_Pai As ReceiptPaymentScreen
    Public ReadOnly Property Tela_Pai As ReceiptPaymentScreen
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Logical_Parent(Of ReceiptPaymentScreen)(Me)
            End If
            Return _Tela_Pai
        End Get
    End Property

    Private Sub DataGrid_Parcelas_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) _
        Handles DataGrid_Parcelas.IsVisibleChanged
        'Remove o foco da tabela de parcelas
        If Me.DataGrid_Parcelas.IsVisible = False Then
            ' Hiding the grid moves focus to Valor, so keyboard focus doesn't stay on an invisible
            ' element.
            Me.Valor.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs the controller's validation and launch on a worker thread, so a failure can't be marked
    ''' on a field directly. The message and target control are captured here and applied later
    ''' through the Dispatcher. Any non-empty message always ends in the dialog after the await,
    ''' even when no field gets marked.
    ''' </summary>
    Private Async Sub Adicionar()
        'Defini a mensagem
        Dim mensagem As String = ""

        'Controle que recebe a mensagem de erro
        Dim controle As Object = Nothing

        'Chama o método novamente adicionando as mensagens de erro
        Await Task.Run(
            Sub()
                Try
                    'Adiciona parcelas
                    Me.Tela_Pai.Controlador. _
                        Controlador_Parcelamento. _
                        Adiciona_Parcelamento()
                Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
                    'Define a mensagem
                    mensagem = ex.Message

                    'Dependendo do nome do campo
                    Select Case ex.Nome_Campo
                        Case "Valor"
                            'Mostra a mensagem de erro
                            controle = Me.Valor

                        Case "Tipo de Parcelamento"
                            'Mostra a mensagem
                            controle = Me.Combobox_Tipo

                        Case "Conta"
                            'Mostra a mensagem de erro
                            controle = Me.Conta_Busca

                        Case "Data Inicial"
                            'Mostra a mensagem de erro
                            controle = Me.Data_Inicial

                        Case "Intervalo"
                            'Mostra a mensagem de erro
                            controle = Me.Intervalo

                        Case "Tipo de Intervalo"
                            'Mostra a mensagem de erro
                            controle = Me.Tipo_Intervalo

                        ' The customer field lives on the parent screen. The summary is shown so
                        ' that field is visible, and the message uses the parent's label instead
                        ' of the exception's field name.
                        Case "Cliente"
                            'Mostra a mensagem de erro
                            controle = Me.Tela_Pai.Cliente_Busca

                            'Exibe o resumo
                            Me.Tela_Pai.Exibe_Resumo = True

                            'Define a mensagem
                            mensagem = "O campo '" & Me.Tela_Pai.Cliente_Fornecedor & "' deve ser preenchido."

                        Case Else
                            ' Exit Sub leaves only the worker lambda, not Adicionar. The message
                            ' is already set, so the dialog still opens, but with no field to mark
                            ' or focus.
                            Exit Sub

                    End Select

                    'Chama a rotina para mostrar a mensagem de erro
                    Me.Dispatcher.BeginInvoke(New UiCallback(
                        Sub()
                            controle.Mensagem_Erro = mensagem
                        End Sub))
                Catch ex As S9_Excecao.Excecoes.Validacao.Valor_Fora_Limites
                    'Defini mensagem
                    mensagem = ex.Message

                    'Dependendo do campo
                    Select Case ex.Campo
                        Case "Qtde."
                            controle = Me.Quantidade_Parcelas
                        Case Else
                            Exit Sub
                    End Select

                    'Mostra a mensagem de erro
                    Me.Dispatcher.BeginInvoke(New UiCallback(
                        Sub()
                            controle.Mensagem_Erro = mensagem
                        End Sub))
                Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
                    'Define a mensagem
                    mensagem = ex.Message

                    Select Case ex.Nome_Campo
                        Case "Qtde."
                            'Mostra a mensagem de erro
                            controle = Me.Quantidade_Parcelas

                        Case "Tipo de Parcelamento"
                            'Mostra a mensagem
                            controle = Me.Combobox_Tipo

                        Case "Conta Prevista"
                            'Mostra a mensagem de erro
                            controle = Me.Button_Lancar_Parcelas
                            ' Leaving here skips the inline error mark. The dialog still opens and
                            ' returns focus to the launch button.
                            Exit Sub

                        Case "Data Inicial"
                            'Mostra a mensagem de erro
                            controle = Me.Data_Inicial

                        Case "Conta"
                            'Mostra a mensagem de erro
                            controle = Me.Conta_Busca

                        Case Else
                            Exit Sub

                    End Select

                    'Mostra a mensagem de erro
                    Me.Dispatcher.BeginInvoke(New UiCallback(
                        Sub()
                            controle.Mensagem_Erro = mensagem
                        End Sub))
                Catch ex As S9_Excecao.Excecoes.Validacao.Periodo_Acima_Limites
                    'Define mensagem
                    mensagem = ex.Message

                    'Dependendo do campo
                    Select Case ex.Campo
                        Case "Intervalo"
                            controle = Me.Intervalo
                        Case Else
                            Exit Sub
                    End Select

                    'Mostra a mensagem de erro
                    Me.Dispatcher.BeginInvoke(New UiCallback(
                        Sub()
                            controle.Mensagem_Erro = mensagem
                        End Sub))

                Catch ex As Exception
                    'Define a mensagem
                    mensagem = ex.Message
                End Try
            End Sub)

        'Mostra uma mensagem caso tenha ocorrido algum erro
        Me.Dispatcher.BeginInvoke(New UiCallback(
            Sub()
                ' An empty message means the launch succeeded. Focus goes back to Valor, ready for
                ' the next entry.
                If mensagem <> "" Then
                    ' Falls back to the root screen and the screen itself when the parent has no
                    ' container set.
                    Dialogo.Exibir(If(Me.Tela_Pai.Container_Raiz, Me.Tela_Pai.Tela_Raiz),
                                   If(Me.Tela_Pai.Container_Desabilitar, Me.Tela_Pai.Tela_Em_Si),
                                   "Atenção", mensagem, Nothing, Nothing, False,
                                   "", Tamanhos_Dialogo_Modal.Medio, Nothing, controle)
                Else
                    Me.Valor.Focus()
                End If
            End Sub))
    End Sub

    ''' <summary>
    ''' Earlier error marks are cleared first so only the marks from this attempt remain.
    ''' </summary>
    Private Sub Button_Lancar_Parcelas_Click() Handles Button_Lancar_Parcelas.Click
        'Limpa mensagens
        Funcoes.Limpa_Mensagens_Erro(Me)

        'Mostra espera circular
        Me.Tela_Pai.Mostrar_Espera_Circular(AddressOf Adicionar)
    End Sub


    ''' <summary>
    ''' At least one selected row is required. Only the selected rows are passed to the controller
    ''' for removal.
    ''' </summary>
    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click
        'Verificar se está selecionando alguma conta para remover
        If (Me.DataGrid_Parcelas.SelectedItems.Count = 0) Then
            'Mostrar mensagem indicando que é obrigatório a seleção de ao menos uma conta para remover
            Dialogo.Exibir(If(Me.Tela_Pai.Container_Raiz, Me.Tela_Pai.Tela_Raiz),
                           If(Me.Tela_Pai.Container_Desabilitar, Me.Tela_Pai.Tela_Em_Si), "Atenção",
                           "Selecione ao menos uma parcela para remover.", Nothing, Nothing, False,
                           "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.PART_Remover)

            'Sai do procedimento
            Exit Sub

        End If

        'Chamar o controlador para remover as contas
        Me.Tela_Pai.Controlador.Controlador_Parcelamento.Remover_Contas(Me.DataGrid_Parcelas.SelectedItems.Cast(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))

    End Sub
    ''' <summary>
    ''' Sets the installment amount to the amount still missing on the parent.
    ''' Button_Divisao_Tabela_Click also calls this.
    ''' </summary>
    Private Sub B_Total_Parc_Click() Handles B_Total_Parc.Click
        'Define o valor com o faltante
        Me.Tela_Pai.Controlador.Controlador_Parcelamento.Valor = Me.Tela_Pai.Controlador.Valor_Faltante

        'Retira o foco instantaneamente para ativar a rotina de validação no saída do foco do campo
        Me.B_Total_Parc.Focus()
    End Sub

    ''' <summary>
    ''' The branch order is read into a local before the filter lambda, so every row is compared
    ''' against the branch current at click time. The filter accepts accounts with a code above zero
    ''' and branch order 0, or any account whose branch order equals the current one.
    ''' </summary>
    Private Sub Conta_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) _
        Handles Conta_Busca.Clicou_Lupa
        'Configurar o ordem filial sem a possibilidade da Virtual errada ser aplicada
        Dim ordem_filial As Integer = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem

        'Chamar a busca
        Me.Tela_Pai.Controlador.Controlador_Parcelamento.Detalhe_Conta_Bancaria. _
        Selecionar(If(Me.Tela_Pai.Container_Raiz, Me.Tela_Pai.Tela_Raiz) _
                   , If(Me.Tela_Pai.Container_Desabilitar, Me.Tela_Pai.Tela_Em_Si) _
                   , "Contas Bancárias - Busca" _
                   , Me.Data_Inicial _
                   , Nothing _
                   , Me.Conta_Busca.Text, Function(A) (A.Codigo > 0 AndAlso A.Ordem_Filial = 0) OrElse A.Ordem_Filial = ordem_filial _
                   , Nothing, Nothing, "" _
                   , Nothing, Nothing, New Thickness, Me.Conta_Busca)

    End Sub

    Private _competenciaHelpPopup As Ajuda_Data_Competencia
    Private Sub B_Ajuda_Data_Competencia_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Data_Competencia.MouseUp
        ' A new popup is created only when none exists or the last one was closed, so repeated
        ' clicks don't stack popups.
        If Me._competenciaHelpPopup Is Nothing OrElse
            Me._competenciaHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Me._competenciaHelpPopup = New Ajuda_Data_Competencia
            Me._competenciaHelpPopup.Mostrar(Me, Me.B_Ajuda_Data_Competencia)
        End If
    End Sub

    Private _competenciaManutHelpPopup As Ajuda_Competencia_Pagar_Manutencao
    Private Sub B_Ajuda_Data_Competencia_Manut_Pagar_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Data_Competencia_Manut_Pagar.MouseUp
        If Me._competenciaManutHelpPopup Is Nothing OrElse
            Me._competenciaManutHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then
            Me._competenciaManutHelpPopup = New Ajuda_Competencia_Pagar_Manutencao
            Me._competenciaManutHelpPopup.Mostrar(Me, Me.B_Ajuda_Data_Competencia_Manut_Pagar)
        End If
    End Sub

    Private Sub UC_Rec_Parcelamento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Detecta se a tecla ALT está pressionada
        Dim alt_pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim ctrl_pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        'Recebe a tecla pressionada
        Dim tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        'Se não estiver com o CTrl ou ALT pressionado
        If Not (ctrl_pressionado Or alt_pressionado) Then
            'Verifica a tecla pressionada
            Select Case tecla
                Case Key.F12
                    'Lança as parcelas
                    e.Handled = True
                    ' F12 is consumed even when the button is disabled, so it never reaches other
                    ' handlers. Focusing the button first makes the field being edited lose focus
                    ' and run its exit validation before launching.
                    If Me.Button_Lancar_Parcelas.IsEnabled = True Then
                        Me.Button_Lancar_Parcelas.Focus()
                        Button_Lancar_Parcelas_Click()
                    End If
            End Select
        End If
    End Sub

#Region " Envia Propriedade Alterada "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub Envia_Propriedade_Alterada(ByVal Nome As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome))
    End Sub

#End Region

    ''' <summary>
    ''' Raising the change for Tela_Pai makes the XAML bindings read it again now that the parent
    ''' can be found. Loaded can fire more than once, so the defaults are applied again each time.
    ''' </summary>
    Private Sub UC_Rec_Parcelamento_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Aplica os valores padrão
        Me.Tela_Pai.Controlador.Controlador_Parcelamento.Aplica_Valores_Padrao()

        'Marca para atualizar a proprieade na Tela Principal
        Me.Envia_Propriedade_Alterada("Tela_Pai")
    End Sub

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The list is cleared before the remaining amount is taken, so the price-table split never
    ''' adds to earlier installments.
    ''' </summary>
    Private Sub Button_Divisao_Tabela_Click(sender As Object, e As RoutedEventArgs) Handles Button_Divisao_Tabela.Click
        'Mensagem padrão
        Dim mensagem As String = ""

        Dim controle As Object = Me.Button_Divisao_Tabela
        Dim espera_circular As New Espera_Circular
        Try
            Modulo_Animacoes.Exibir_Tela(espera_circular, Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, True)

            'Copia o Valor total para o DataGrid
            Me.Tela_Pai.Controlador.Controlador_Parcelamento.Lista_Formas_Contas.Clear()

            'Assume o valor em aberto
            Me.B_Total_Parc_Click()

            'Faz a validações
            Me.Tela_Pai.Controlador.Controlador_Parcelamento.Validar_Valor_Parcelamento()

            'Adiciona a divisao da tabela apenas no caso do valor não ser zero
            If Me.Tela_Pai.Controlador.Controlador_Parcelamento.Valor > 0 Then
                ' The split follows the parent's price table order.
                Me.Tela_Pai.Controlador.Controlador_Parcelamento.Adicionar_Divisao_Tabela(Me.Tela_Pai.Controlador.Ordem_Tabela_Preco)
            End If
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            'Define a mensagem padão
            mensagem = ex.Message

            'Recebe o nome do campo
            Select Case ex.Nome_Campo
                Case "Valor"
                    ' An incorrect field other than Valor is marked on the division button itself.
                    controle = Me.Valor
            End Select

            'Mostra a mensagem
            controle.Mensagem_Erro = mensagem
        Catch ex As Exception
            'Mostra a mensagem de erro
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False,
                           "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
            Sub()
                'Oculta a espera circular
                Modulo_Animacoes.Ocultar_Tela(espera_circular)
            End Sub)
        End Try

        'Oculta a espera circular
        Modulo_Animacoes.Ocultar_Tela(espera_circular)
    End Sub

    Private Sub DataGrid_Parcelas_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) _
        Handles DataGrid_Parcelas.Alterou_Ordenacao
        'Prende o evento da troca do template
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            'Recebe a coluna
            Dim c As JaltaRioDataGridColuna_Template = e.Coluna

            ' Sorting by code swaps the template so the code shows first in bold. Any other sort
            ' path shows the name first.
            If e.SortMemberPath = "Codigo_Conta_Bancaria" Then
                c.CellTemplate = FindResource("Template_Conta_Destaque_Codigo")
            Else
                c.CellTemplate = FindResource("Template_Conta_Destaque_Nome")
            End If
        End If
    End Sub

    Private _Ajuda_Tela_Carne As Ajuda_Tela_Carne
    Private Sub B_Ajuda_Tela_Carne_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Tela_Carne.MouseUp
        If _Ajuda_Tela_Carne Is Nothing OrElse _Ajuda_Tela_Carne.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Tela_Carne = New Ajuda_Tela_Carne
            _Ajuda_Tela_Carne.Mostrar(Me, B_Ajuda_Tela_Carne)
        End If
    End Sub
End Class
