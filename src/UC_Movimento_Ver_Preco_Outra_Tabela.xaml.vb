Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Movimento_Ver_Preco_Outra_Tabela
    Implements INotifyPropertyChanged

#Region " Controle de Tela Inicial "

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private _Espera As Espera_Circular

    Private _Habilita_Parcelas As Boolean = True

    Public Property Habilita_Parcelas As Boolean
        Get
            Return _Habilita_Parcelas
        End Get
        Set(value As Boolean)
            _Habilita_Parcelas = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Habilita_Parcelas"))
        End Set
    End Property

    ''' <summary>
    ''' WithEvents is required for the Handles clause on Controlador_Itens_Pesquisa_Concluida.
    ''' </summary>
    Private WithEvents _Novo_Controlador As Classe_Movimento_Saida_Tela_Saida
    Private ReadOnly _Trava_Novo_Controlador As New Object
    Public ReadOnly Property Novo_Controlador As Classe_Movimento_Saida_Tela_Saida
        Get
            ' Created on first access, which can happen on a worker thread inside Busca_Movimento.
            ' PropertyChanged is then raised from that thread.
            SyncLock _Trava_Novo_Controlador
                If _Novo_Controlador Is Nothing Then
                    _Novo_Controlador = New Classe_Movimento_Saida_Tela_Saida(True)
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Novo_Controlador"))
                End If
                Return _Novo_Controlador
            End SyncLock
        End Get
    End Property
    Private _Controlador_Tabela As New Classe_Tabelas_Preco
    Public ReadOnly Property Tela_Pai As ITela_Movimento

    Public Sub New(ByVal Tela_Pai As ITela_Movimento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Tela_Pai = Tela_Pai
        ' The XAML binds straight to this control's properties, including
        ' Novo_Controlador.Formas_Parcelamentos_Outra_Tabela.
        Me.DataContext = Me
        ' _Tela_Pai must be assigned before this call, because the lookup reads
        ' Tela_Pai.Controlador_Movimento on a worker thread.
        Busca_Movimento()
    End Sub

    Private _Forma_Pagamento_Selecionado As Enumerador.Movimento.Formas_Pagamento_Total_Em_Outra_Tabela = Enumerador.Movimento.Formas_Pagamento_Total_Em_Outra_Tabela.Indefinido

    Public Property Forma_Pagamento_Selecionado As Enumerador.Movimento.Formas_Pagamento_Total_Em_Outra_Tabela
        Get
            Return _Forma_Pagamento_Selecionado
        End Get
        Set(value As Enumerador.Movimento.Formas_Pagamento_Total_Em_Outra_Tabela)
            _Forma_Pagamento_Selecionado = value
            ' Limits are recalculated before the change is announced, which also resets both
            ' installment counts to 0.
            Calcula_Limite_Parcelas()
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Forma_Pagamento_Selecionado"))
        End Set
    End Property

    Private _Limite_Parcelas As Integer

    Public Property Limite_Parcelas As Integer
        Get
            Return _Limite_Parcelas
        End Get
        Set(value As Integer)
            _Limite_Parcelas = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Limite_Parcelas"))
        End Set
    End Property

    Private _Valor_Minimo_Parcelas As Decimal

    Public Property Valor_Minimo_Parcelas As Decimal
        Get
            Return _Valor_Minimo_Parcelas
        End Get
        Set(value As Decimal)
            _Valor_Minimo_Parcelas = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Valor_Minimo_Parcelas"))
        End Set
    End Property

    Private _Quantidade_Parcelas As Integer = 0

    Public Property Quantidade_Parcelas As Integer
        Get
            Return _Quantidade_Parcelas
        End Get
        Set(ByVal value As Integer)
            _Quantidade_Parcelas = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Quantidade_Parcelas"))
            ' Valor_Parcela is only announced here. Its value changes only through its own setter.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Valor_Parcela"))

        End Set
    End Property

    Private _Valor_Parcela As Decimal = 0

    Public Property Valor_Parcela As Decimal
        Get
            Return _Valor_Parcela
        End Get
        Set(ByVal value As Decimal)
            _Valor_Parcela = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Valor_Parcela"))
        End Set
    End Property

    Private _Nova_Tabela_Preco As View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco

    Public Property Nova_Tabela_Preco As View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco

        Get
            Return _Nova_Tabela_Preco
        End Get

        Set(value As View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)

            _Nova_Tabela_Preco = value
            ' B_Gravar starts disabled in XAML and is enabled here on the first non-null
            ' selection.
            If Nova_Tabela_Preco IsNot Nothing Then B_Gravar.IsEnabled = True

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Nova_Tabela_Preco"))

            ' This is a fire-and-forget recalculation. The setter returns before the new total and
            ' installment value are ready.
            Calcula_Valor_Parcela_Nova_Tabela()

        End Set

    End Property

    Private _Preco_Final_Somado_Nova_Tabela As Decimal = 0

    Public Property Preco_Final_Somado_Nova_Tabela As Decimal

        Get
            Return _Preco_Final_Somado_Nova_Tabela
        End Get

        Set(value As Decimal)
            _Preco_Final_Somado_Nova_Tabela = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Preco_Final_Somado_Nova_Tabela"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Valor_Parcela_Nova_Tabela"))

        End Set

    End Property

    Private _Limite_Parcelas_Nova_Tabela As Integer

    Private Property Limite_Parcelas_Nova_Tabela As Integer

        Get
            Return _Limite_Parcelas_Nova_Tabela
        End Get

        Set(value As Integer)
            _Limite_Parcelas_Nova_Tabela = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Limite_Parcelas_Nova_Tabela"))

        End Set

    End Property

    Private _Valor_Minimo_Parcelas_Nova_Tabela As Decimal

    Public Property Valor_Minimo_Parcelas_Nova_Tabela As Decimal

        Get
            Return _Valor_Minimo_Parcelas_Nova_Tabela
        End Get

        Set(value As Decimal)
            _Valor_Minimo_Parcelas_Nova_Tabela = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Valor_Minimo_Parcelas_Nova_Tabela"))

        End Set

    End Property

    Private _Quantidade_Parcelas_Nova_Tabela As Integer = 0

    Public Property Quantidade_Parcelas_Nova_Tabela As Integer

        Get
            Return _Quantidade_Parcelas_Nova_Tabela
        End Get

        Set(ByVal value As Integer)
            _Quantidade_Parcelas_Nova_Tabela = value

            If value = 0 Then
                _Valor_Parcela_Nova_Tabela = 0
            Else
                _Valor_Parcela_Nova_Tabela = _Preco_Final_Somado_Nova_Tabela / value
            End If

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Quantidade_Parcelas_Nova_Tabela"))
            ' This announces the recomputed Valor_Parcela_Nova_Tabela.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Valor_Parcela_Nova_Tabela"))

        End Set

    End Property

    Private _Valor_Parcela_Nova_Tabela As Decimal = 0

    Public Property Valor_Parcela_Nova_Tabela As Decimal

        Get
            Return _Valor_Parcela_Nova_Tabela
        End Get

        Set(ByVal value As Decimal)

            _Valor_Parcela_Nova_Tabela = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Valor_Parcela_Nova_Tabela"))

        End Set

    End Property

    Private _Tabelas_Preco_Disponiveis As IList

    Public Property Tabelas_Preco_Disponiveis As IList
        Get
            Return _Tabelas_Preco_Disponiveis
        End Get

        Private Set(value As IList)
            _Tabelas_Preco_Disponiveis = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tabelas_Preco_Disponiveis"))
        End Set
    End Property

#End Region

#Region " Rotina Chamada pela Tela Pai para Salvar Faz parte da Inferface "

#Region " Botões "

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Voltar()
    End Sub

    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Gravar()
    End Sub

#End Region

    Private Sub Voltar()

        ' The screen hides with a 300 ms animation, and focus then moves to the parent's next
        ' field.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.Mover_Foco_Proximo(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Gravar has two exclusive paths. With Habilita_Parcelas it reprices and saves the parent
    ''' movement, then jumps to Fecha_Tela. Otherwise it records a new outgoing movement through
    ''' Novo_Controlador. Both paths read Nova_Tabela_Preco.Ordem, so a table must already be
    ''' chosen. B_Gravar starts disabled in XAML and F2 checks for Nothing before calling it.
    ''' </summary>
    Private Async Sub Gravar()

        Dim Resultado As String

        If Habilita_Parcelas Then

            Await Task.Run(Sub()

                               ' Order matters here: taxes are configured, the new table's Ordem
                               ' is set, and only then are the totals recalculated, so the totals
                               ' use the new table's prices. This whole block runs on a worker
                               ' thread.
                               Tela_Pai.Controlador_Movimento.Controlador_Itens.Configurar_Impostos_Itens()

                               Tela_Pai.Controlador_Movimento.Linha.Ordem_Tabela_Preco = Nova_Tabela_Preco.Ordem

                               Tela_Pai.Controlador_Movimento.Calcula_Campos_Totalizadores(Nothing)

                               Dim Item As Movimento_Item

                               ' Acima de tudo qualquer alteração de tabela tem que gerar um Log de precificação
                               ' Nessa caso qual a tabela anterior para onde foi alterada e quando foi alterada
                               ' , para que o usuário tenha coerência quando for analisar algum eventual problema após a edição dos Itens
                               ' De tabela de preço em um movimento.

                               For Each Item In Tela_Pai.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos

                                   ' Esse Log será inserido via rotina, na função de salvar
                                   ' , quando o último campo alterado for Ordem_Tabela_Preco
                                   ' , de fato nós não vamos incluir diretamente os campos
                                   ' , dessa maneira a auditoria não vai ser qualqeuer maneira afetada
                                   ' , caso qualquer usuário tente alterar algum desses itens manualmente ele terá de cumprir os mesmos requerimentos

                                   Item.Linha_Banco_Dados.Nome_Tabela_Preco = Nova_Tabela_Preco.Nome

                               Next

                           End Sub)

            ' This runs after the Await, back on the UI context. The save comes before
            ' Cancela_Orcamento, so the repriced movement is stored before the budget state is
            ' dropped.
            Tela_Pai.Controlador_Movimento.Gravar()

            Tela_Pai.Controlador_Movimento.Cancela_Orcamento()

            ' The jump skips building the new movement but still goes through the gateway message
            ' check below.
            GoTo Fecha_Tela

        End If

        ' A informação HTML_Footer_Externo eu usei para
        ' sinalizar que esse pedido for gravado a partir da tela de alterações de preço

        ' é usado nos Rels.

        Novo_Controlador.Linha.HTML_Footer_Externo = Nova_Tabela_Preco.Ordem

        ' Aqui eu estou jogando o mesmo produtos da Tela Movimento
        ' Sendo que atraves desse Controlador, estou dando um Acha
        ' e vou fazer algumas alterações pontuais para gerar um movimento de Saída.
        ' Os procedimentos de Efetivação de Estoque e Financeiro é feito automático
        ' na função de saída nova tabela.

        ' Primeiro o Gravando vai verificar no Incremento Pesquisar os campos que foram alterados
        ' e assim irá fazer o Gravando - Alterar +a Saida - Nova Tabela

        ' Alterar

        Novo_Controlador.Acha1(Tela_Pai.Controlador_Movimento.Linha.Ordem, True, False)

        ' Adicionar

        Novo_Controlador.Nova_Linha_Itens()

        ' Gravar

        Novo_Controlador.Gravar()

        ' Fecha a Tela Movimento porque não é mais possível para ela continuar em execução

        Tela_Pai.Controlador_Movimento.Cancelar()

        ' Essa Saída, nesse modelo servirá apenas para gerar o Aviso
        ' por estar zerada, portanto vamos propeirar finalizando o
        ' Controlador dela sem fazer as devidas efetivações de estoque e financeiro

        Novo_Controlador.Linha.Efetivado_Estoque = False

        Novo_Controlador.Linha.Efetivado_Financeiro = False

Fecha_Tela:

        ' After either path, pending gateway messages decide the outcome. If there is any text, a
        ' dialog is shown and focus returns to B_Gravar, leaving this screen open. Empty text
        ' closes the screen through Voltar.
        Resultado = Integracao.Gateway_Pagamento.Vefica_Mensagens()

        Await Me.Dispatcher.InvokeAsync(Sub()

                                            If Not String.IsNullOrEmpty(Resultado) Then

                                                Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", Resultado, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MaxSize1,
                                                               Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)

                                            Else

                                                Voltar()

                                            End If

                                        End Sub)

    End Sub

    Private Sub UC_Movimento_Ver_Preco_Outra_Tabela_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded fires again each time the control re-enters the visual tree. The static flag
        ' limits the initial focus to the first load.
        Static FocusInitialized As Boolean

        If FocusInitialized Then
            Exit Sub
        End If
        FocusInitialized = True

        Setar_Foco()

    End Sub

    Private Sub Setar_Foco()

        ' Colocado esse tratamento aqui pra que qundo esse controle for carregado em qualquer tela e grupo que não o de Tabela de preço
        'o foco seja jogado automaticamente para o botão de voltar
        If Ambiente.Seguranca.Habilita_Corporate Then
            Combo_Formas.Focus()
        Else
            B_Voltar.Focus()
        End If

    End Sub

    Private Sub UC_Movimento_Ver_Preco_Outra_Tabela_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        ' Handled is set first and cleared only in Case Else, so Escape and F2 never reach the
        ' parent. F2 is consumed even when no table is chosen.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                B_Voltar_Click()

            Case Key.F2

                If Nova_Tabela_Preco IsNot Nothing Then

                    B_Gravar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Handled through WithEvents on _Novo_Controlador. It resets the header and every item to not
    ''' effected before the new table is applied.
    ''' </summary>
    Private Sub _Novo_Controlador_Pesquisa_Concluida() Handles _Novo_Controlador.Controlador_Itens_Pesquisa_Concluida

        Dim Item As Movimento_Item_Saida

        ' Como o comportamento desse movimento mudou para uma geração de movimento, todos os itens devem receber o valor false ao carregar
        ' Anteriormente acontecia do Finaceiro estar marcado como True e o movimento não ser gerado

        For Each Item In Novo_Controlador.Controlador_Itens.Lista_Tipo

            Item.Linha_Banco_Dados.Efetivado_Financeiro = False
            Item.Linha_Banco_Dados.Estoque_Efetivado = False

        Next

        Novo_Controlador.Linha.Efetivado_Estoque = False

        Novo_Controlador.Linha.Efetivado_Financeiro = False

        ' Reapplies the selected table after a reload. It does nothing to prices when no table is
        ' selected, but it still hides the wait animation.
        Prepara_Nova_Tabela()

    End Sub

    Private Sub TextBox_Quantidade_Parcelas_Valor_Changed(sender As Object, e As RoutedEventArgs) Handles TextBox_Quantidade_Parcelas.Valor_Changed

        Me.TextBox_Quantidade_Parcelas.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()

        Valida_Quantidade(Quantidade_Parcelas)

    End Sub

    Private Sub TextBox_Quantidade_Parcelas_Nova_Tabela_Valor_Changed(sender As Object, e As RoutedEventArgs) Handles TextBox_Quantidade_Parcelas_Nova_Tabela.Valor_Changed

        ' The binding expression can be Nothing, for example before bindings are applied.
        ' UpdateSource would then fail, so the handler exits.
        If Me.TextBox_Quantidade_Parcelas_Nova_Tabela.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty) Is Nothing Then

            Exit Sub

        End If

        Me.TextBox_Quantidade_Parcelas_Nova_Tabela.GetBindingExpression(JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()

        Valida_Quantidade_Nova_Tabela(Quantidade_Parcelas_Nova_Tabela)

    End Sub

    Private Async Sub Calcula_Valor_Parcela_Nova_Tabela()

        Await Busca_Tabela()

    End Sub

    Private Async Sub Busca_Movimento()

        Await Task.Run(Sub()

                           Novo_Controlador.Acha1(Tela_Pai.Controlador_Movimento.Linha.Ordem, True, False)

                           _Controlador_Tabela.Acha1(Novo_Controlador.Linha.Ordem_Tabela_Preco)

                           Tabelas_Preco_Disponiveis = Novo_Controlador.Tabelas_Preco_Disponiveis

                           Calcula_Limite_Parcelas()

                       End Sub)

    End Sub

    Private Async Function Busca_Tabela() As Task

        Await Task.Run(Sub() Prepara_Nova_Tabela())

    End Function

    ''' <summary>
    ''' This runs on a worker thread when called from Busca_Tabela, and on the raising thread when
    ''' called from the search-completed handler. The UI is reached only through property change
    ''' notifications and the Dispatcher call at the end.
    ''' </summary>
    Private Sub Prepara_Nova_Tabela()

        If Nova_Tabela_Preco IsNot Nothing Then

            Novo_Controlador.Linha.Ordem_Tabela_Preco = Nova_Tabela_Preco.Ordem

            Novo_Controlador.Calcula_Campos_Totalizadores(Nothing)

            Calcula_Limite_Parcelas()

            ' The total is read only after Ordem_Tabela_Preco changes and the totals are
            ' recalculated, so it reflects the new table.
            Preco_Final_Somado_Nova_Tabela = Novo_Controlador.Linha.Preco_Final_Somado

            ' Decimal division by zero throws, so a count of 0 yields a value of 0. Example: a
            ' total of 1200.00 with 3 installments gives 400.00 per installment.
            If _Quantidade_Parcelas_Nova_Tabela = 0 Then

                Valor_Parcela_Nova_Tabela = 0

            Else

                Valor_Parcela_Nova_Tabela = Preco_Final_Somado_Nova_Tabela / _Quantidade_Parcelas_Nova_Tabela

            End If

        End If

        ' Após a execução o Foco estava sendo colocado aguardando a criação do Wait_Spin, falando que continuava sendo problema de timing.
        ' Coloquei com invoke e parece que resolveu agora

        Me.Dispatcher.BeginInvoke(Sub()
                                      Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, Sub() Setar_Foco(), False, Nothing)
                                  End Sub)

    End Sub
#End Region


    ''' <summary>
    ''' Called by the Forma_Pagamento_Selecionado setter, Busca_Movimento and Prepara_Nova_Tabela.
    ''' Each call resets both installment boxes to 0 and clears their warnings, so changing the
    ''' payment form or the table discards typed counts. Especie_ID.Value throws if the parent line
    ''' has no species.
    ''' </summary>
    Private Async Sub Calcula_Limite_Parcelas()

        Dim Identificador_WorkFlow As New Guid

        Identificador_WorkFlow = New Guid(Novo_Controlador._Seguranca.Identificador_WorkFlow)

        ' The original and new-table pairs are fetched with the same species and workflow id, so
        ' they hold equal values after this method.
        Limite_Parcelas = Novo_Controlador.Retorna_Limite_Parcelas(Tela_Pai.Controlador_Movimento.Linha.Especie_ID.Value, Identificador_WorkFlow)

        Valor_Minimo_Parcelas = Novo_Controlador.Retorna_Valor_Minimo_Parcelas(Tela_Pai.Controlador_Movimento.Linha.Especie_ID.Value, Identificador_WorkFlow)

        Limite_Parcelas_Nova_Tabela = Novo_Controlador.Retorna_Limite_Parcelas(Tela_Pai.Controlador_Movimento.Linha.Especie_ID.Value, Identificador_WorkFlow)

        Valor_Minimo_Parcelas_Nova_Tabela = Novo_Controlador.Retorna_Valor_Minimo_Parcelas(Tela_Pai.Controlador_Movimento.Linha.Especie_ID.Value, Identificador_WorkFlow)

        Await Me.Dispatcher.InvokeAsync(Sub()

                                            Me.TextBox_Quantidade_Parcelas.Mensagem_Atencao = ""
                                            Me.TextBox_Quantidade_Parcelas.Valor = 0D
                                            Me.TextBox_Quantidade_Parcelas_Nova_Tabela.Mensagem_Atencao = ""
                                            Me.TextBox_Quantidade_Parcelas_Nova_Tabela.Valor = 0D

                                        End Sub)

    End Sub

    Private Async Sub Valida_Quantidade(ByVal Quantidade_Parcelas As Integer)

        Dim Resultado As Boolean

        Dim Mensagem As String

        Dim Identificador_WorkFlow As New Guid

        Identificador_WorkFlow = New Guid(Novo_Controlador._Seguranca.Identificador_WorkFlow)

        ' Esse sub é interessante que o Quantidade parcelas estau completamentev vinculada no banco somento com text Change
        ' , da forma que esta o binding , o valor pode estar errado ao validar, antes de tentar validar eu tenho que 
        ' força atualiazação do que foi digitado para depois verificar se é valido ou não

        ' Não estou usando ainda aqui as funções do controlador para verificar essas variáveis, esse processo ainda é o que existia na tela anterior
        ' Deve ser incorporado fortemente ao controladoro para que não seja mais necessário a troca entre quantidade e valor minimo da parcela
        ' Dessa maneira reduzindo uma grande descosistência de regras de negócio

        Limite_Parcelas = Novo_Controlador.Retorna_Limite_Parcelas(Tela_Pai.Controlador_Movimento.Linha.Especie_ID.Value, Identificador_WorkFlow)

        Mensagem = ""

        ' The original side is validated against the parent movement's total. The new-table side
        ' uses Preco_Final_Somado_Nova_Tabela instead.
        If Not Novo_Controlador.Valida_Limite_Parcelas(Quantidade_Parcelas, Limite_Parcelas, Tela_Pai.Controlador_Movimento.Linha.Preco_Final_Somado, Valor_Minimo_Parcelas, Mensagem) Then

            ' Verifica se falha com relação ao Limite de Parcelas
            ' Se não foi essa falha então a validação é feita com relação ao valor minimo

            Await Me.Dispatcher.InvokeAsync(Sub()

                                                Mensagem = "O limite de parcelas para " & Ex_Enumeradores.Ler_Nome(_Forma_Pagamento_Selecionado) & " é de " & Limite_Parcelas.ToString

                                                Me.TextBox_Quantidade_Parcelas.Mensagem_Erro = Mensagem

                                            End Sub)

            Resultado = False

        Else

            Resultado = True

        End If

        If Resultado = False Then

            Await Me.Dispatcher.InvokeAsync(Sub()

                                                If Limite_Parcelas <= 0 OrElse Quantidade_Parcelas <= Limite_Parcelas Then

                                                    Mensagem = "O valor mínimo para " & Ex_Enumeradores.Ler_Nome(_Forma_Pagamento_Selecionado) & " é de " & FormatNumber(Valor_Minimo_Parcelas, 2)

                                                    Me.TextBox_Quantidade_Parcelas.Mensagem_Erro = Mensagem

                                                End If

                                            End Sub)

            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MaxSize1,
                           Nothing, Me.TextBox_Quantidade_Parcelas, Nothing, "", TextAlignment.Center, False, True, False)

        End If

    End Sub

    Private Async Sub Valida_Quantidade_Nova_Tabela(ByVal Quantidade_Parcelas_Nova_Tabela As Integer)


        Dim Resultado As Boolean

        Dim Mensagem As String

        Dim Identificador_WorkFlow As New Guid

        Identificador_WorkFlow = New Guid(Novo_Controlador._Seguranca.Identificador_WorkFlow)

        ' Esse sub é interessante que o Quantidade parcelas estau completamentev vinculada no banco somento com text Change
        ' , da forma que esta o binding , o valor pode estar errado ao validar, antes de tentar validar eu tenho que 
        ' força atualiazação do que foi digitado para depois verificar se é valido ou não

        ' Não estou usando ainda aqui as funções do controlador para verificar essas variáveis, esse processo ainda é o que existia na tela anterior
        ' Deve ser incorporado fortemente ao controladoro para que não seja mais necessário a troca entre quantidade e valor minimo da parcela
        ' Dessa maneira reduzindo uma grande descosistência de regras de negócio

        Limite_Parcelas_Nova_Tabela = Novo_Controlador.Retorna_Limite_Parcelas(Tela_Pai.Controlador_Movimento.Linha.Especie_ID.Value, Identificador_WorkFlow)

        Mensagem = ""

        If Not Novo_Controlador.Valida_Limite_Parcelas(Quantidade_Parcelas_Nova_Tabela, Limite_Parcelas_Nova_Tabela, Preco_Final_Somado_Nova_Tabela,
                                                       Valor_Minimo_Parcelas_Nova_Tabela, Mensagem) Then

            ' Verifica se falha com relação ao Limite de Parcelas
            ' Se não foi essa falha então a validação é feita com relação ao valor minimo

            Await Me.Dispatcher.InvokeAsync(Sub()

                                                Mensagem = "O limite de parcelas para " & Ex_Enumeradores.Ler_Nome(_Forma_Pagamento_Selecionado) & " é de " & Limite_Parcelas_Nova_Tabela.ToString

                                                Me.TextBox_Quantidade_Parcelas_Nova_Tabela.Mensagem_Erro = Mensagem

                                            End Sub)

            Resultado = False

        Else

            Resultado = True

        End If

        If Resultado = False Then

            Await Me.Dispatcher.InvokeAsync(Sub()

                                                If Limite_Parcelas_Nova_Tabela <= 0 OrElse Quantidade_Parcelas_Nova_Tabela <= Limite_Parcelas_Nova_Tabela Then

                                                    Mensagem = "O valor mínimo para " & Ex_Enumeradores.Ler_Nome(_Forma_Pagamento_Selecionado) & " é de " & FormatNumber(Valor_Minimo_Parcelas_Nova_Tabela, 2)

                                                    Me.TextBox_Quantidade_Parcelas_Nova_Tabela.Mensagem_Erro = Mensagem

                                                End If

                                            End Sub)

            Await Me.Dispatcher.InvokeAsync(Sub()

                                                ' Unlike Valida_Quantidade, this dialog opens inside
                                                ' a Dispatcher call and uses this control's
                                                ' Tela_Em_Si as the host grid.
                                                Dialogo.Exibir(Tela_Pai.Grid_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MaxSize1,
                                                               Nothing, Me.TextBox_Quantidade_Parcelas_Nova_Tabela, Nothing, "", TextAlignment.Center, False, True, False)

                                            End Sub)

        End If

    End Sub

End Class
