' A WPF user control that lets the user pick a replacement operation for the current movement and
' reports the choice through Concluiu_Troca. The parent ITela_Movimento supplies the movement
' controller, the root grid and focus movement, and a subclass supplies the internal operations
' controller built in the constructor. The operation field opens a lookup from Detalhe_Operacao,
' filtered by the movement's entry/exit code. Trocar then validates the chosen value, loads that
' operation's row, hides the control with an animation and raises the event with the row, while
' Voltar hides it and raises the event with Nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados.S9DbContext
Imports S9_Funcoes.Modulo_Animacoes
Imports System.ComponentModel
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Partial Public MustInherit Class OperationSwapControl
    Inherits UserControl
    Implements INotifyPropertyChanged
#Region "Eventos"
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Carries the loaded operation row on a confirmed swap, or Nothing when the user goes back.
    ''' </summary>
    Public Event Concluiu_Troca(Operacao As S9_Classe_Dados.Operacoes)
#End Region
#Region "Propriedades"
    ''' <summary>
    ''' Set in the constructor before InitializeComponent; the movement controller, root grid and
    ''' focus movement all come from it.
    ''' </summary>
    Private _Tela_Pai As ITela_Movimento

    'propriedades necessarias pra funcionar dialogo..devem ser alimentadas pelo container
    Public Property Container As Grid
    ''' <summary>
    ''' When left Nothing, both are filled on demand with the parent's Grid_Raiz and this control's
    ''' Tela_Em_Si before the lookup or the permission error is shown.
    ''' </summary>
    Public Property Container_Desabilitar As Grid


    'A tela pode ser alterada em tempo de execucao para calcular produtos...
    Protected ReadOnly Property Controlador_Movimento As S9_Classes.Classe_Movimento
        Get
            ' Read through the parent on every access, so a controller replaced at run time is
            ' used at once.
            Return _Tela_Pai.Controlador_Movimento
        End Get
    End Property
    ''' <summary>
    ''' Assigned once in the constructor by the subclass factory; B_Trocar_Click uses it to load the
    ''' selected operation's row.
    ''' </summary>
    Private ReadOnly Property Controlador_Interno As Classe_Operacoes_Movimento

    Private _Detalhe_Operacao As Detalhes_Sub_Tabela(Of Operacoes)
    Public ReadOnly Property Detalhe_Operacao As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            ' Built on first read, so the filter is evaluated at that moment and keeps the
            ' entry/exit direction the movement had then.
            If _Detalhe_Operacao Is Nothing Then _Detalhe_Operacao = New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem", 9999999999, Monta_Filtro_Detalhe_Operacao())
            Return _Detalhe_Operacao
        End Get
    End Property

    Private _Nova_Operacao As Boolean
    Public Property Nova_Operacao As Boolean
        Get
            Return _Nova_Operacao
        End Get
        Set(value As Boolean)
            _Nova_Operacao = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so choosing the operation already in use is rejected unless a caller turns
    ''' this off.
    ''' </summary>
    Private _Validar_Mesma_Operacao As Boolean = True

    Public Property Validar_Mesma_Operacao As Boolean
        Get
            Return _Validar_Mesma_Operacao
        End Get
        Set(value As Boolean)
            _Validar_Mesma_Operacao = value
            Envia_Propriedade_Alterada()
        End Set
    End Property
#End Region
#Region "Contrutor"
    ''' <summary>
    ''' Construtor desta tela's
    ''' </summary>
    Public Sub New(Tela_Pai As ITela_Movimento)
        ' This call is required by the designer.
        _Tela_Pai = Tela_Pai
        InitializeComponent()

        ' Runs after _Tela_Pai is set and the XAML is loaded, so the override may use the parent
        ' screen.
        _Controlador_Interno = Instancia_Controlador_Operacoes()
    End Sub
    Public MustOverride Function Instancia_Controlador_Operacoes() As Classe_Operacoes_Movimento
#End Region
#Region "I/Os"
    Protected Overridable Function Monta_Filtro_Detalhe_Operacao() As System.Linq.Expressions.Expression(Of Func(Of Operacoes, Boolean))
        ' The code is read once outside the lambda, so the expression compares against that
        ' captured value.
        Dim Code As String = Ler_Codigo(Controlador_Movimento.Entrada_Saida_Enum)
        ' Keeps operations with a positive code whose type is not one of the internal operation
        ' types and whose entry/exit matches the movement.
        Return Function(F As Operacoes) F.Codigo > 0 And Not Ambiente.Movimento.Operacoes_Internas_Tipos.Contains(F.Tipo) And F.Entrada_Saida = Code
    End Function
    Private Sub Operacao_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles JaltaRioTextBox_Operacao.Clicou_Lupa
        If Container Is Nothing Then Container = _Tela_Pai.Grid_Raiz
        If Container_Desabilitar Is Nothing Then Container_Desabilitar = Tela_Em_Si

        ' Uses the backing field, so it relies on Detalhe_Operacao having been read beforehand to
        ' create the lookup.
        _Detalhe_Operacao.Selecionar(Container, Container_Desabilitar, "Operações de " & Controlador_Movimento.Entrada_Saida & " - Busca", JaltaRioTextBox_Operacao, , JaltaRioTextBox_Operacao.Text, , , Nothing, , Nothing, , New Thickness(175))
    End Sub
#End Region
#Region "Botões"
    Private Sub B_Trocar_Click() Handles B_Trocar.Click
        B_Trocar.Focus()
        ' Both Nothing and 0 count as no operation chosen.
        If _Detalhe_Operacao.Valor_Salvar Is Nothing OrElse _Detalhe_Operacao.Valor_Salvar = 0 Then
            Dim Mensagem_Erro = "O campo 'Operação' deve ser preenchido."
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, , , , , 1, , JaltaRioTextBox_Operacao)
            JaltaRioTextBox_Operacao.Mensagem_Erro = Mensagem_Erro
            Exit Sub
        End If

        Try
            ' Signals a disallowed operation by throwing; the exception message is shown to the
            ' user.
            Controlador_Movimento.Verificar_Operacao_Liberada_Funcionario(Me._Detalhe_Operacao.Valor_Salvar)
        Catch ex As Exception
            If Container Is Nothing Then Container = _Tela_Pai.Grid_Raiz
            If Container_Desabilitar Is Nothing Then Container_Desabilitar = Tela_Em_Si
            Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", ex.Message, , , , , 1, , JaltaRioTextBox_Operacao)
            Exit Sub
        End Try

        'A validação ocorre apenas para os casos em que as operações possuem níveis úica, pois neste caso trocar de operações é sempre sinal de erro de usuário.. Para os outros casos é apenas um aviso..
        If Validar_Mesma_Operacao AndAlso _Detalhe_Operacao.Valor_Salvar = _Tela_Pai.Controlador_Movimento.Controlador_Operacoes.Linha.Ordem Then
            ' Valor_Salvar is compared with Ordem of the current operation row, so the lookup
            ' stores the Ordem value.
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, Tela_Em_Si, "Atenção", Controlador_Movimento.Entrada_Saida & " já utiliza a operação selecionada.", , , , , 1, , JaltaRioTextBox_Operacao)
            Exit Sub
        End If

        ' Looks up by that same Ordem value and leaves the found row in Controlador_Interno.Linha.
        Controlador_Interno.Acha1_Movimento_Ordem(_Detalhe_Operacao.Valor_Salvar)

        Dim Operation = Controlador_Interno.Linha


        'se a operação seleciona for diferente do regime tributario da entrada/saida é avisado para o usuário, pequenas divergencias podem ser corrigidas na criação da entrada/saida
        If Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida AndAlso Ler_Item(Of Enumerador.Tipos_Regime_Tributario, String)(Operation.CRT_Cli_For) <> Enumerador.Tipos_Regime_Tributario.Nenhum AndAlso Operation.CRT_Cli_For <> Controlador_Movimento.Controlador_Cli_For.Linha.Regime_Tributario Then
            Dim Mensagem_Erro = String.Format("A operação selecionada está configurada com o Regime Tributário '{1}', diferente do definido para o {0} informado. Favor corrigir.", If(Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Entrada, "fornecedor", "cliente"), Ler_Item(Of Enumerador.Tipos_Regime_Tributario, String)(Operation.CRT_Cli_For))
            Dialogo.Exibir(_Tela_Pai.Grid_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, , , , , 1, , JaltaRioTextBox_Operacao)
            JaltaRioTextBox_Operacao.Mensagem_Erro = Mensagem_Erro
            Exit Sub
        End If

        ' The event is raised only after the 300 ms hide finishes and focus has moved to the
        ' parent's next field.
        Ocultar_Tela(Me, 300, , , Sub()
                                       _Tela_Pai.Mover_Foco_Proximo()
                                       RaiseEvent Concluiu_Troca(Operation)
                                   End Sub)
    End Sub
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Ocultar_Tela(Me, 300, , , Sub()
                                       _Tela_Pai.Mover_Foco_Proximo()
                                       RaiseEvent Concluiu_Troca(Nothing)
                                   End Sub)
    End Sub
    Private Sub UC_Movimento_Troca_Tabela_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        JaltaRioTextBox_Operacao.Focus()
    End Sub
#End Region
#Region "Geral"
    ''' <summary>
    ''' Handled is set first and cleared only for other keys, so F2 and Escape never reach parent
    ''' handlers.
    ''' </summary>
    Private Sub UC_Movimento_Troca_Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' F2 runs the same path as clicking Trocar, including moving focus to the button
                ' first.
                If B_Trocar.IsEnabled Then
                    B_Trocar.Focus()
                    B_Trocar_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled AndAlso B_Voltar.IsVisible Then B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
    ''' <summary>
    ''' CallerMemberName fills Nome with the calling property's name, so setters can call this
    ''' without arguments.
    ''' </summary>
    Protected Overloads Sub Envia_Propriedade_Alterada(<System.Runtime.CompilerServices.CallerMemberName> Optional ByVal Nome As String = "")
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nome))
    End Sub
#End Region
End Class
