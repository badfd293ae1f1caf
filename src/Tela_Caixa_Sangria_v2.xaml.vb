' Runs a till cash-withdrawal screen. On construction it opens a till picker, pre-filled with the
' caller's till or the user's default till. Once a till is confirmed, it builds a
' Classe_Sangria_Caixa_v2 for that till and binds the screen to it. After that, the buttons and
' F-keys can fill in the amount, ask a permitted employee to release the withdrawal, or start a
' confirmation balloon. The balloon's Verifica_Sucesso handler calls Confirmar on the controller,
' logs the breakdown and resets the values. Controlador stays unset until the picker confirms, so
' the handlers that use it rely on that step having run; cancelling the withdrawal reruns the
' picker step.
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Animacoes
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.Enum
Imports S9_Ambiente.Enumerador.Financeiro
Imports System.Printing
Imports S9_Funcoes.Dialogo
Imports S9_Excecao
Imports S9_Classes

Imports S9_DirtyChecker
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Collections.ObjectModel

Partial Public Class Tela_Caixa_Sangria_v2
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
#Region "Variaveis"
    ''' <summary>
    ''' Passed to the help opener when F1 is pressed, so help opens for this screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Sangria_Caixa
    Private _Tela_Origem As Enumerador.Financeiro.Tela_De_Origem
    Private _Ordem_Filial As Integer
    ''' <summary>
    ''' Till from the caller, where zero means none was given. It is overwritten by each confirmed
    ''' picker value.
    ''' </summary>
    Private _Ordem_Caixa As Integer

    ''' <summary>
    ''' Watches the controls inside Grid_Raiz_Conteudo once the constructor sets its Container.
    ''' </summary>
    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

    ''' <summary>
    ''' Replaced with a new instance every time a till is confirmed in the picker.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Sangria_Caixa_v2
    Public Property Controlador As Classe_Sangria_Caixa_v2
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Sangria_Caixa_v2)
            _Controlador = value
        End Set
    End Property
#End Region
#Region "Construtor"
    Public Sub New(Tela_Origem As Enumerador.Financeiro.Tela_De_Origem, Ordem_Filial As Integer, Ordem_Caixa As Integer)
        MyBase.New()
        ' InitializeComponent creates the named XAML elements, so it must run before
        ' Grid_Raiz_Conteudo is given to the dirty checker.
        Me.InitializeComponent()

        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Grid_Raiz_Conteudo

        _Tela_Origem = Tela_Origem
        _Ordem_Filial = Ordem_Filial
        _Ordem_Caixa = Ordem_Caixa

        ' The screen opens with the till picker on top; nothing is bound until that picker
        ' confirms.
        Escolher_Caixa()

    End Sub
#End Region
#Region "Sub_Novo"
    Private Sub Escolher_Caixa()

        Dim Tela_Escolher_Caixa As New UcSangriaInformarCaixa
        ' Kept in a field so the confirm handler can read the chosen till from this same picker
        ' instance.
        _Tela_Escolher_Caixa = Tela_Escolher_Caixa

        Tela_Escolher_Caixa.Detalhe_Caixa.Valor_Salvar = _Ordem_Caixa

        ' Stays True unless the user is not a superuser and has a default till whose
        ' Permite_Alterar is False.
        Dim Habilitar_Alterar_Caixa As Boolean = True
        Dim Ordem_Caixa_Padrao As Integer

        ' The employee lookup is disposed when the Using block ends, after its values have been
        ' copied into the locals.
        Using _Controlador_Funcionario As New Classe_Funcionarios

            With _Controlador_Funcionario

                '// Verifica permissao do funcionario
                If .Acha1(Usuario_Atual.Instancia.Ordem) AndAlso
                    .Linha.Permitir_Logar_Caixa_Padrao AndAlso
                    .Controlador_Caixas_Padrao.Acha1(Usuario_Atual.Instancia.Ordem,
                                                     _Ordem_Filial) Then

                    With .Controlador_Caixas_Padrao.Linha
                        '// Traz caixa padrão
                        If .Ordem_Caixa > 0 Then
                            Ordem_Caixa_Padrao = .Ordem_Caixa
                            ' A till from the caller wins over the default. For example, with
                            ' caller 0 and default 7 the picker shows 7; with caller 3 it keeps 3.
                            If _Ordem_Caixa = 0 Then
                                Tela_Escolher_Caixa.Detalhe_Caixa.Valor_Salvar = Ordem_Caixa_Padrao
                            End If
                        End If

                        '// Verifica se é para habilitar o botão de alterar caixa
                        If Not Usuario_Atual.Instancia.Superusuario AndAlso
                                .Ordem_Caixa > 0 Then
                            ' Only a non-superuser with a default till is bound by
                            ' Permite_Alterar. Superusers, and users without a default, can always
                            ' change the till.
                            Habilitar_Alterar_Caixa = .Permite_Alterar

                        End If

                    End With   '-- .Controlador_Caixas_Padrao.Linha

                End If   '-- Buscar caixa padrao

            End With   '-- _Controlador_Funcionario

        End Using   '-- _Controlador_Funcionario


        Tela_Escolher_Caixa.Caixa.IsEnabled = Habilitar_Alterar_Caixa

        ' The callback runs once the picker is shown. It focuses the till field when the till can
        ' be edited and none came from the caller, and otherwise focuses the confirm button.
        Modulo_Animacoes.Exibir_Tela(Tela_Escolher_Caixa, Me.Tela_Raiz, Me.Tela_Em_Si,
                                     True, , , ,
                                     Sub()
                                         If Tela_Escolher_Caixa.Caixa.IsEnabled AndAlso
                                                _Ordem_Caixa = 0 Then

                                             Tela_Escolher_Caixa.Caixa.Focus()

                                         Else

                                             Tela_Escolher_Caixa.B_Confirmar.Focus()

                                         End If
                                     End Sub)

        ' Each call creates a new picker and wires these handlers to it, so reopening the picker
        ' does not stack handlers on the old instance.
        AddHandler Tela_Escolher_Caixa.Confirmou, AddressOf Tela_Filial_Caixa_Escolher_Confirmou


        ' Cancelling the picker closes the whole withdrawal screen.
        AddHandler Tela_Escolher_Caixa.Cancelou, Sub() Fechar(False)

    End Sub

    Private _Tela_Escolher_Caixa As UcSangriaInformarCaixa

    ''' <summary>
    ''' The till chosen in the picker: what it holds is read for its withdrawal, the picker closes and the value to
    ''' take is next.
    ''' </summary>
    Private Sub Tela_Filial_Caixa_Escolher_Confirmou()
        ' Because the chosen till is written back to _Ordem_Caixa, a later reopening of the picker
        ' starts with this till and skips focusing the till field.
        _Ordem_Caixa = CInt(_Tela_Escolher_Caixa.Detalhe_Caixa.Valor_Salvar)
        Controlador = New Classe_Sangria_Caixa_v2(_Ordem_Caixa)
        ' All bindings on the screen now read from the new controller.
        DataContext = Controlador
        ' Hides the picker, then places focus in the value field so the amount can be typed at
        ' once.
        Ocultar_Tela(_Tela_Escolher_Caixa, 300, 0, True, Sub() Adic_Ret_Valor.Focus(), False, Nothing)
    End Sub
#End Region
#Region "Carregar"
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

    End Sub

#End Region
#Region "Botões_Tela"
    Private Sub B_Disponivel_Click(sender As Object, e As RoutedEventArgs) Handles B_Disponivel.Click
        ' Runs the dirty checker's forced load with False before the amount is overwritten.
        _DChecker.Forcar_Carregar(False)

        ' Fills the amount to withdraw with the whole available cash.
        Controlador.Valor_Retirar = Controlador.Valor_Disponivel

    End Sub

    ''' <summary>
    ''' Rather than closing, this reopens the till picker; confirming again replaces the controller.
    ''' </summary>
    Private Sub B_Cancelar_Mov_Click() Handles B_Cancelar_Mov.Click
        '// Fecha Sangria
        Escolher_Caixa()

    End Sub

    ''' <summary>
    ''' Corporate installations only see the standard message, and the balloon is never started.
    ''' </summary>
    Private Sub B_Confirmar_Mov_Click() Handles B_Confirmar_Mov.Click
        '// Confirma Sangria do caixa

        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Corporate Then

            Dialogo_Modal.Mostrar("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, B_Cancelar_Mov, Nothing, Nothing, False, "OK", 1)

            Exit Sub

        End If

        ' The screen stays disabled while the balloon runs; each branch of Verifica_Sucesso
        ' enables it again.
        Tela_Em_Si.IsEnabled = False

        '// Backgound daqui! 
        Balao_Confirmar_Mov.Iniciar()

    End Sub

    Private Sub B_Troca_Funcionario_Click() Handles B_Troca_Funcionario.Click
        '// Liberar sangria

        '-------------------

        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Corporate Then

            Dialogo_Modal.Mostrar("Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, B_Cancelar_Mov, Nothing, Nothing, False, "OK", 1)

            Exit Sub

        End If

        '-------------------

        Dim Tela_Acesso_Alterar As New Tela_Acesso_Permissao(Me.Tela_Raiz,
                                                             "Liberar Sangria",
                                                             "",
                                                             Filial_Atual.Instancia.Ordem,
                                                             False, Me,
                                                             "Estilo_Expander_Busca_Financeiro",
                                                             "Estilo_Borda_Externa_Financeiro")

        AddHandler Tela_Acesso_Alterar.Validou_Usuario,
            Sub(Super_Usuario As Boolean, Permissoes As ObservableCollection(Of Funcionarios_Conf), Ordem_Usuario As Integer, ByRef Cancelar_Fechamento As Boolean)

                ' FirstOrDefault yields False when no permission entry matches, so a missing entry
                ' counts as a denial.
                Dim Permitido As Boolean = Permissoes.Where(Function(i) i.Tela = "Tela_Mov_Caixa" And i.ID = "FIN_MOVIMENTO_CAIXA_SANGRIA_LIBERAR").Select(Function(i) i.Valor_Boolean).FirstOrDefault()

                If Not Super_Usuario AndAlso Not Permitido Then

                    ' Setting this keeps the access screen open, so another employee can be tried.
                    Cancelar_Fechamento = True

                    Dialogo_Modal.Mostrar("Atenção", "Esse funcionário não possui permissão para liberar a sangria do caixa.", Tela_Acesso_Alterar.Funcionario, Nothing, Nothing, False, "OK", 1)

                Else

                    ' Stores the releasing employee's order on the controller before the release
                    ' is logged.
                    Controlador.Ordem_Funcionario_Sangria = Ordem_Usuario

                    Dim Log_Liberacao As String = "Sangria do Caixa " & Controlador.Detalhe_Caixa.Valor_Chave & " - " &
                                                  Controlador.Detalhe_Caixa.Valor_Detalhe & " liberada pelo funcionário " &
                                                  Tela_Acesso_Alterar.Funcionario.Text & " - " & Tela_Acesso_Alterar.Funcionario_Nome.Text

                    Log.Escrever(Modulo.Financeiro, Telas.Sangria_Caixa, Acao_INTERMEDIARIO.Liberar, Log_Liberacao)

                End If

            End Sub

        ' Returns focus to the value field however the access screen closes.
        AddHandler Tela_Acesso_Alterar.Tela_Fechou, Sub() Adic_Ret_Valor.Focus()

        Modulo_Animacoes.Exibir_Tela(Tela_Acesso_Alterar, Me.Tela_Raiz, Me.Tela_Em_Si, True, , , ,
                                     Sub() Tela_Acesso_Alterar.Funcionario.Focus())

    End Sub

#End Region
#Region "Confirmar Sangria"
    Private Sub Balao_Confirmar_Mov_Verifica_Sucesso(sender As Object, e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Confirmar_Mov.Verifica_Sucesso
        Try
            ' Focus target given back to the balloon through its event arguments.
            e.Objeto_foco = B_Cancelar_Mov
            ' The log and the success message are reached only if Confirmar returns without
            ' throwing.
            Controlador.Confirmar()


            Monta_Log_Sangria()


            Tela_Em_Si.IsEnabled = True

            ' The callback runs after the message is dismissed. It clears the values and reloads
            ' them from the till, and it opens the coupon only when the till's
            ' Sangria_Imprimir_Cupom flag is set.
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A sangria foi concluída!", , , , , 1, , Me.Adic_Ret_Valor,
                   Sub()
                       Controlador.Limpar_Valores()

                       Controlador.Atualizar_Valores()

                       '-------------------------

                       If Controlador.Controlador_Caixa.Linha.Sangria_Imprimir_Cupom Then
                           Abrir_Cupom_Sangria()

                       End If

                       '-------------------------

                   End Sub, , , , True)

            e.Sucesso = True

        Catch S9_Excec As S9_Excecao.Excecoes.Permissao.Funcionario_Acao_Nao_Permitada

            ' A permission refusal shows its message with a callback that opens the release
            ' screen, so the user can get a release and confirm again.
            e.Sucesso = False


            Tela_Em_Si.IsEnabled = True

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", S9_Excec.Message, , , , , 1,
                   , Me.B_Troca_Funcionario, Sub() B_Troca_Funcionario_Click(),
                   , , , True)

        Catch ex As Exception
            ' Any other error only shows its message and leaves focus on the release button.
            e.Sucesso = False

            Tela_Em_Si.IsEnabled = True

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , 1,
                   , Me.B_Troca_Funcionario, , , , , True)


        End Try

    End Sub

    Private Sub Abrir_Cupom_Sangria()

    End Sub

    Private Sub Tela_Sangria_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled up front; Case Else clears the flag so unlisted keys keep
        ' routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                '// Ajuda
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2
                '// Balao_Confirmar_Mov

                If B_Confirmar_Mov.IsEnabled Then
                    B_Confirmar_Mov.Focus()
                    ' Shortcuts run the same path as the button, and only while that button is
                    ' enabled.
                    B_Confirmar_Mov_Click()

                End If

            Case Key.F4
                '// Liberar sangria

                If B_Troca_Funcionario.IsEnabled Then
                    B_Troca_Funcionario.Focus()
                    B_Troca_Funcionario_Click()

                End If


            Case Key.Escape
                '// Fecha Sangria

                If B_Cancelar_Mov.IsEnabled Then
                    B_Cancelar_Mov.Focus()
                    B_Cancelar_Mov_Click()

                End If


            Case Else
                e.Handled = False

        End Select


    End Sub

    ''' <summary>
    ''' Builds and writes the withdrawal log. Cash is listed only when above zero, while cards,
    ''' cheques and vouchers are listed whenever their flag is set, even at zero. For example, cash
    ''' 100 and cards 50.255 with the other flags off gives a total of 150.255, which is written as
    ''' 150.26.
    ''' </summary>
    Private Sub Monta_Log_Sangria()
        '// Formata log da sangria
        Dim log As String = "Sangria do Caixa " & Controlador.Detalhe_Caixa.Valor_Chave & " - " &
                            Controlador.Detalhe_Caixa.Valor_Detalhe & "."

        ' The total adds the unrounded values; it is rounded only when written, so it can differ
        ' from the sum of the rounded parts.
        Dim Total As Decimal = 0

        '// Valor em Dinheiro
        If Controlador.Valor_Retirar > 0 Then
            log &= "Dinheiro: " & Math.Round(Controlador.Valor_Retirar, 2) & ". "
            Total += Controlador.Valor_Retirar
        End If

        '// Valor em cartão
        If Controlador.Retirar_Cartoes = True Then
            log &= "Cartões: " & Math.Round(Controlador.Valor_Cartoes, 2) & ". "
            Total += Controlador.Valor_Cartoes
        End If

        '// Valor em cheques
        If Controlador.Retirar_Cheques = True Then
            log &= "Cheques: " & Math.Round(Controlador.Valor_Cheques, 2) & ". "
            Total += Controlador.Valor_Cheques
        End If

        '// Valores em vales
        If Controlador.Retirar_Vales = True Then
            log &= "Vales: " & Math.Round(Controlador.Valor_Vales, 2) & ". "
            Total += Controlador.Valor_Vales
        End If

        '// Total da sangria
        log &= "Total retirado: " & Math.Round(Total, 2) & ". "

        '// Edição do log
        S9_Classe_Dados.Util.Log.Log.Escrever(Modulo.Financeiro, Telas.Sangria_Caixa, Acao_INTERMEDIARIO.Finalizar_O_Pedido, log)

    End Sub

#End Region
#Region "Evento_Fechamento Tela"

    Private Sub Botoes_Controle_Tela_Antes_Desacoplar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Desacoplar

        '// Remove a opção de redimensionamento da janela de parceiros e procurar pela Janela Host
        Dim Janela_Parceiro As Window = Janela_Responsavel
        ' Resizing is removed only when the screen is hosted in a JaltaRioJanela_Host; other
        ' windows are left as they are.
        If TypeOf Janela_Parceiro Is JaltaRioControls.JaltaRioJanela_Host Then
            Janela_Parceiro.ResizeMode = ResizeMode.NoResize
        End If

    End Sub

#End Region

End Class
