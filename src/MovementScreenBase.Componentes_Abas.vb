' Builds and swaps the user controls hosted inside a movement screen, and gates switching between
' its tabs. Prepara_Tela runs the setup for a new movement in a fixed order: it refreshes which
' effectivation content shows, opens an item line with the seller and price defaults, builds the
' receipt/payment control, expands the products tab, shows the summary detail panel, moves focus
' and starts the menu animation. The hosted controls live in the _UC_ fields. The recreate methods
' detach the previous instance from its grid before adding the new one. Trocar_Coringa and
' Diminuir_Aba drive the visual changes through short storyboards built in code.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRioControls
Imports S9_DirtyChecker
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Data.Entity
Imports JaltaRio_Funcoes
Imports System.Data.Entity.Infrastructure
Imports S9_Classes.Fiscal
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports System.Windows.Threading
Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel

#Region "Componentes TAB_PrincipaL"


    ''' <summary>
    ''' Delegates entirely to Modulo_Movimento_Saida, handing it this screen, the controller and the
    ''' eight content elements for stock, financial and service-only effectivation states.
    ''' </summary>
    Public Sub Mostra_Oculta_Efetivacao()
        Modulo_Movimento_Saida.Mostra_Oculta_Efetivacao(Me, Controlador_Movimento, Conteudo_Estoque_Efetivado, Conteudo_Estoque_Nao_Efetivado, Conteudo_Estoque_Desefetivado, Conteudo_Financ_Efetivado, Conteudo_Financ_Nao_Efetivado, Conteudo_Financ_Desefetivado, Conteudo_Somente_Servico_Efetivado, Conteudo_Somente_Servico_Desefetivado)
    End Sub

    ''' <summary>
    ''' Entry movements get no simplified-exchange control. For any other type, the existing
    ''' instance is detached first, so Grid_Host_Devolucao holds only the freshly built one.
    ''' </summary>
    Private Sub Cria_UC_Troca_Simplificada()

        If Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Entrada Then
            Exit Sub
        End If

        If Grid_Host_Devolucao.Children.Contains(_UC_Troca_Simplificada) Then
            Grid_Host_Devolucao.Children.Remove(_UC_Troca_Simplificada)
        End If

        _UC_Troca_Simplificada = New Tela_Troca_Simplificada(Me)
        Grid_Host_Devolucao.Children.Add(_UC_Troca_Simplificada)

    End Sub

    ''' <summary>
    ''' Creation goes through the factory Instanciar_UC_Movimento_Prod_Serv, and Configurar binds
    ''' the control to this screen before it is placed in Grid_Host_ProdServ.
    ''' </summary>
    Private Sub Cria_UC_Prod_Serv()

        _UC_Movimento_Prod_Serv = Instanciar_UC_Movimento_Prod_Serv()
        _UC_Movimento_Prod_Serv.Configurar(Me)
        Grid_Host_ProdServ.Children.Add(_UC_Movimento_Prod_Serv)

    End Sub

    ''' <summary>
    ''' Rebuilds the receipt/payment control from scratch for the given cash register order. Any
    ''' previous instance is removed from its host so the grid keeps a single one.
    ''' </summary>
    Protected Sub Cria_UC_Recebimento_Pagamento(ByVal Ordem_Caixa As Int32)

        If Grid_Host_Recebimento_Pagamento.Children.Contains(_UC_Recebimento_Pagamento) Then
            Grid_Host_Recebimento_Pagamento.Children.Remove(_UC_Recebimento_Pagamento)
        End If

        ' Instantiation goes through the overridable Chamar_Instanciar_Recebimento_Pagamento. The
        ' lines below assume it leaves _UC_Recebimento_Pagamento set.
        Chamar_Instanciar_Recebimento_Pagamento(Ordem_Caixa)

        _UC_Recebimento_Pagamento.Permite_Resumo = False
        _UC_Recebimento_Pagamento.Exibe_Cabecalho = False

        ' A saved movement (Ordem not 0) whose financial side is already effected opens on the
        ' ReceiptSummaryControl page, but only when the slider menu contains one. If it doesn't,
        ' no page is selected here. New or not-yet-effected movements start on the first available
        ' page.
        If Controlador_Movimento.Linha.Ordem <> 0 AndAlso
            Controlador_Movimento.Linha.Efetivado_Financeiro = True Then
            If _UC_Recebimento_Pagamento.Slider_Menu.Retorna_UserControl(Of ReceiptSummaryControl)() IsNot Nothing Then
                _UC_Recebimento_Pagamento.Slider_Menu.Seleciona_UserControl(Of ReceiptSummaryControl)(Nothing, Nothing)
            End If
        Else
            _UC_Recebimento_Pagamento.Slider_Menu.Seleciona_Primeiro_Disponivel()
        End If

        ' The control is added only after its flags and starting page are set.
        Grid_Host_Recebimento_Pagamento.Children.Add(_UC_Recebimento_Pagamento)

    End Sub

    ''' <summary>
    ''' Default factory hook; derived screens may override it to supply a different receipt/payment
    ''' control, as long as they assign _UC_Recebimento_Pagamento.
    ''' </summary>
    Protected Overridable Sub Chamar_Instanciar_Recebimento_Pagamento(ByVal Ordem_Caixa As Int32)
        _UC_Recebimento_Pagamento = Instanciar_UC_Movimento_Recebimento_Pagamento(Ordem_Caixa)
    End Sub

#End Region

#Region "Método Interface Acoplável"

    ''' <summary>
    ''' Prepares the screen for a new movement. The vendor, second vendor and commissioned-party
    ''' values plus the price table become defaults of the first item line, and Ordem_Caixa is
    ''' passed to the receipt/payment control.
    ''' </summary>
    Public Overridable Sub Prepara_Tela(ByVal Ordem_Vendedor_1 As Int32,
                                        ByVal Codigo_Vendedor_1 As Int32,
                                        ByVal Nome_Vendedor_1 As String,
                                        ByVal Ordem_Tabela_Preco As Int32,
                                        ByVal Ordem_Vendedor_2 As Int32,
                                        ByVal Codigo_Vendedor_2 As Int32,
                                        ByVal Nome_Vendedor_2 As String,
                                        ByVal Ordem_Comissionado As Int32,
                                        ByVal Codigo_Comissionado As Int32,
                                        ByVal Nome_Comissionado As String,
                                        ByVal Ordem_Caixa As Int32)


        Mostra_Oculta_Efetivacao()

        ' A new item line must exist before Inicializa_Padroes_Linha fills it with the defaults.
        Controlador_Movimento.Controlador_Itens.Nova_Linha()

        Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Ordem_Tabela_Preco, Ordem_Vendedor_1, Ordem_Vendedor_2, Ordem_Comissionado, Codigo_Vendedor_1, Nome_Vendedor_1, Codigo_Vendedor_2, Nome_Vendedor_2, Codigo_Comissionado, Nome_Comissionado)

        Cria_UC_Recebimento_Pagamento(Ordem_Caixa)
        Aumentar_Aba(Abas_Movimento.Prod_Serv, True)

        Trocar_Coringa(Of UC_Movimento_Detalhes_Resumo)()

        ' Focus moves to the next focusable element after the products header, so typing can start
        ' without a click.
        _UC_Movimento_Prod_Serv.UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))

        ' FindResource throws if the key is missing, and DirectCast fails if the resource is not a
        ' Storyboard.
        DirectCast(FindResource("Exibir_Menu_Esconder"), Animation.Storyboard).Begin()

        If Exibir_Detalhes_Cli_For Then
            Icone_Atencao_Cli_For_Saidas.Piscar()
            Icone_Atencao_Cli_For_Entradas.Piscar()
        End If

        If Exibir_Detalhes_Operacao Then
            Icone_Atencao_Operacao_Saidas.Piscar()
        End If

        ' Cleared last so the setup steps above are not counted as user edits.
        Controlador_Movimento.Movimento_Alterado = False

    End Sub

#End Region

#Region "Métodos Base Movimento"

    ''' <summary>
    ''' Returns False to block switching to the given tab, showing a dialog first for the
    ''' Recebimento and Entrega refusals. Devolucao and Frete are refused silently by movement
    ''' direction.
    ''' </summary>
    Protected Overridable Function Validar_Troca_Aba(Aba As Abas_Movimento) As Boolean

        Select Case Aba
            Case Abas_Movimento.Recebimento

                If Not Controlador_Movimento.Controlador_Operacoes.Linha.Movimenta_Dinheiro Then
                    Exibir_Dialogo("Atenção", "Esta operação está configurada para não permitir efetivar o financeiro.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                    Return False
                End If

            Case Abas_Movimento.Entrega

                If Ambiente.Banco_Dados.Base_OffLine Then
                    Exibir_Dialogo("Atenção", "Não será possível realizar entregas quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                    Return False
                End If

                ' A movement whose product list, with excluded items ignored, is empty cannot open
                ' the delivery tab.
                If Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos.Count <= 0 Then
                    Exibir_Dialogo("Atenção", "Essa saída não possui produtos lançados. Não será possível abrir a aba de frete.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                    Return False
                End If

                ' Raises change notifications for quantity and weight so the delivery tab shows
                ' current totals. The case then ends and the method reaches the final Return True.
                Controlador_Movimento.Controlador_Movimento_Entrega.Envia_Propriedade_Alterada("Quantidade_Itens")
                Controlador_Movimento.Controlador_Movimento_Entrega.Envia_Propriedade_Alterada("Peso_Itens")


            Case Abas_Movimento.Devolucao

                If Ambiente.Banco_Dados.Base_OffLine Then
                    Exibir_Dialogo("Atenção", "Não será possível realizar devoluções quando estiver em modo offline.", Retorna_Objeto_Foco_Aba_Atual(), False, Nothing)
                    Return False
                End If

                ' Devoluções pass only on exit (Saida) movements, after the offline check. Frete,
                ' by contrast, passes only on entry movements.
                If Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Saida Then
                    Return True
                Else
                    Return False
                End If
            Case Abas_Movimento.Frete
                If Controlador_Movimento.Entrada_Saida_Enum = Enumerador.Movimento.Tipo_Movimento.Entrada Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return True
        End Select

        ' Reached only by the Recebimento and Entrega cases after all their checks pass.
        Return True

    End Function


#End Region


    ''' <summary>
    ''' Builds a 100 ms fade of the target's Opacity to the given value, starting from whatever the
    ''' current value is.
    ''' </summary>
    Private Function Cria_Animacao_Opacity_Coringa(ByVal Alvo As UserControl, Opacity As Double) As DoubleAnimation
        Dim Retorno As New DoubleAnimation

        Retorno.Duration = TimeSpan.FromMilliseconds(100)
        Retorno.To = Opacity

        Animation.Storyboard.SetTarget(Retorno, Alvo)
        Animation.Storyboard.SetTargetProperty(Retorno, New PropertyPath("Opacity"))

        Return Retorno
    End Function

    ''' <summary>
    ''' Tempo is the duration in milliseconds. Trocar_Coringa uses 100 to collapse a panel as its
    ''' fade ends and 0 to make a panel visible at once.
    ''' </summary>
    Private Function Cria_Animacao_Visibility_Coringa(ByVal Alvo As UserControl, ByVal Visibility As Visibility, ByVal Tempo As Int32) As VisibilityAnimation
        Dim Retorno As New VisibilityAnimation

        Retorno.Duration = TimeSpan.FromMilliseconds(Tempo)
        Retorno.To = Visibility

        Animation.Storyboard.SetTarget(Retorno, Alvo)
        Animation.Storyboard.SetTargetProperty(Retorno, New PropertyPath("Visibility"))

        Return Retorno
    End Function

    ''' <summary>
    ''' Shows one of the three detail panels chosen by the type argument and hides the other two.
    ''' For example, Trocar_Coringa(Of UC_Movimento_Detalhes_Cliente) fades and collapses the
    ''' summary and product panels while the client panel fades in.
    ''' </summary>
    Public Sub Trocar_Coringa(Of Tipo As UserControl)(Optional ByVal DataContext As Object = Nothing, Optional ByVal Callback As Action = Nothing)

        Dim Animacao As New Animation.Storyboard
        Dim Novo_UC As UserControl = Nothing

        Select Case GetType(Tipo)
            Case GetType(UC_Movimento_Detalhes_Resumo)
                Novo_UC = _Detalhe_Resumo

                Animacao.Children.Add(Cria_Animacao_Opacity_Coringa(_Detalhe_Cliente, 0))
                Animacao.Children.Add(Cria_Animacao_Opacity_Coringa(_Detalhe_Prod_Serv, 0))

                Animacao.Children.Add(Cria_Animacao_Visibility_Coringa(_Detalhe_Cliente, Visibility.Collapsed, 100))
                Animacao.Children.Add(Cria_Animacao_Visibility_Coringa(_Detalhe_Prod_Serv, Visibility.Collapsed, 100))

            Case GetType(UC_Movimento_Detalhes_Cliente)
                Novo_UC = _Detalhe_Cliente

                Animacao.Children.Add(Cria_Animacao_Opacity_Coringa(_Detalhe_Resumo, 0))
                Animacao.Children.Add(Cria_Animacao_Opacity_Coringa(_Detalhe_Prod_Serv, 0))

                Animacao.Children.Add(Cria_Animacao_Visibility_Coringa(_Detalhe_Resumo, Visibility.Collapsed, 100))
                Animacao.Children.Add(Cria_Animacao_Visibility_Coringa(_Detalhe_Prod_Serv, Visibility.Collapsed, 100))

            Case GetType(MovimentoDetalhesProduto)
                Novo_UC = _Detalhe_Prod_Serv

                Animacao.Children.Add(Cria_Animacao_Opacity_Coringa(_Detalhe_Resumo, 0))
                Animacao.Children.Add(Cria_Animacao_Opacity_Coringa(_Detalhe_Cliente, 0))

                Animacao.Children.Add(Cria_Animacao_Visibility_Coringa(_Detalhe_Resumo, Visibility.Collapsed, 100))
                Animacao.Children.Add(Cria_Animacao_Visibility_Coringa(_Detalhe_Cliente, Visibility.Collapsed, 100))

            Case Else
                ' Any type other than the three detail panel types is rejected with an exception,
                ' before any animation runs.
                Throw New Exception("O Tipo definido não foi implementado.")
        End Select

        ' The panel keeps its current DataContext when none is passed.
        If DataContext IsNot Nothing Then
            Novo_UC.DataContext = DataContext
        End If

        ' The callback runs synchronously, after the DataContext is set but before the animation
        ' starts.
        If Callback IsNot Nothing Then Callback.Invoke()

        ' The new panel becomes visible at time 0 so its fade-in can be seen, while the other two
        ' only collapse once their 100 ms fade completes.
        Animacao.Children.Add(Cria_Animacao_Opacity_Coringa(Novo_UC, 1))
        Animacao.Children.Add(Cria_Animacao_Visibility_Coringa(Novo_UC, Visibility.Visible, 0))

        Animacao.Begin()
    End Sub

    ''' <summary>
    ''' Collapses a tab grid by animating Width and Opacity to 0 over 250 ms. A grid whose Width is
    ''' already 0 or less is left untouched.
    ''' </summary>
    Private Sub Diminuir_Aba(ByVal Aba As Grid)

        If Aba.Width <= 0 Then
            Exit Sub
        End If

        Dim Animacao_Largura, Animacao_Opacidade As DoubleAnimation
        Dim Animacao As New Animation.Storyboard

        Animacao_Largura = New DoubleAnimation
        Animacao_Largura.To = 0
        Animacao_Largura.Duration = TimeSpan.FromMilliseconds(250)

        Animacao_Opacidade = New DoubleAnimation
        Animacao_Opacidade.To = 0
        Animacao_Opacidade.Duration = TimeSpan.FromMilliseconds(250)

        Animation.Storyboard.SetTarget(Animacao_Largura, Aba)
        Animation.Storyboard.SetTargetProperty(Animacao_Largura, New PropertyPath("Width"))

        Animation.Storyboard.SetTarget(Animacao_Opacidade, Aba)
        Animation.Storyboard.SetTargetProperty(Animacao_Opacidade, New PropertyPath("Opacity"))

        Animacao.Children.Add(Animacao_Largura)
        Animacao.Children.Add(Animacao_Opacidade)

        ' Disabled immediately, so the tab takes no input during the 250 ms collapse.
        Aba.IsEnabled = False

        Animacao.Begin()
    End Sub

End Class
