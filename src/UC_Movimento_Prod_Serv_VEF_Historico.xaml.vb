' A WPF user control that lists the delivery history rows for one selected stock detail item. The
' constructor keeps the control that gets focus back on exit, stores the item, copies its decimal
' places to four quantity fields, starts the query and binds itself as DataContext. The query runs
' on a worker thread and replaces Lista_Historico, whose setter raises PropertyChanged so bindings
' refresh. Escape or the back button hides the control with an animation and then refocuses the
' stored control.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Data.Entity
Imports S9_Classe_Dados.S9DbContext
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes

Public Class UC_Movimento_Prod_Serv_VEF_Historico
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Set once in the constructor and used only by the hide callback in B_Voltar_Click.
    ''' </summary>
    Private _Retorno_Foco As Control = Nothing
    Public Property Item_Selecionado As View_Movimento_Prod_Serv_Detalhe_Estoque
        Get
            Return _Item_Selecionado
        End Get
        Set(value As View_Movimento_Prod_Serv_Detalhe_Estoque)
            _Item_Selecionado = value
            Envia_Propriedade_Alterada("Item_Selecionado")
        End Set
    End Property
    Private _Item_Selecionado As View_Movimento_Prod_Serv_Detalhe_Estoque

    Public Sub Envia_Propriedade_Alterada(Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
    End Sub

    Public Property Lista_Historico As ObjectModel.ObservableCollection(Of View_Entrega_Futura_Historico)
        Get
            Return _Lista_Historico
        End Get
        Set(value As ObjectModel.ObservableCollection(Of View_Entrega_Futura_Historico))
            _Lista_Historico = value
            Envia_Propriedade_Alterada("Lista_Historico")
        End Set
    End Property
    Private _Lista_Historico As ObjectModel.ObservableCollection(Of View_Entrega_Futura_Historico)

    Public Sub New(Item As View_Movimento_Prod_Serv_Detalhe_Estoque, Retorno_Foco As Control)
        InitializeComponent()

        _Retorno_Foco = Retorno_Foco

        Me.Item_Selecionado = Item

        ' Item must not be Nothing, because these lines dereference it.
        Saldo_Anterior.Casas_Decimais = Item_Selecionado.Qtde_Fracionada_Casas_Decimais
        Credito.Casas_Decimais = Item_Selecionado.Qtde_Fracionada_Casas_Decimais
        Debito.Casas_Decimais = Item_Selecionado.Qtde_Fracionada_Casas_Decimais
        Saldo_Final.Casas_Decimais = Item_Selecionado.Qtde_Fracionada_Casas_Decimais
        ' Pesquisar is Async Sub, so the constructor does not wait for it, and DataContext may be
        ' set before any results exist.
        Pesquisar()

        DataContext = Me

    End Sub

    Private Async Sub Pesquisar()

        Try
        Await Task.Run(Sub()

                           ' The context is opened and disposed inside the worker thread.
                           Using BM As S9DbContext = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

                               ' The rows must match all five key fields of the item. A Nothing
                               ' Ordem_Edicao is compared as 0, so an item with no edition matches
                               ' history rows whose Ordem_Edicao is 0.
                               Dim Consulta_Base = BM.Set(Of View_Entrega_Futura_Historico)().
                                   Where(Function(Historico) Historico.Ordem_Prod_Serv = Item_Selecionado.Ordem_Prod_Serv And
                                         Historico.Sequencia = Item_Selecionado.Sequencia And
                                         Historico.Ordem_Cor = Item_Selecionado.Ordem_Cor And
                                         Historico.Ordem_Tamanho = Item_Selecionado.Ordem_Tamanho And
                                         Historico.Ordem_Edicao = If(Item_Selecionado.Ordem_Edicao.HasValue, Item_Selecionado.Ordem_Edicao.Value, 0)).
                                   OrderBy(Function(Historico) Historico.Numero_Linha).
                                   Select(Function(Historico) Historico)

                               ' ToList loads the rows before the context is disposed. The setter
                               ' raises PropertyChanged from the worker thread.
                               Lista_Historico = New ObjectModel.ObservableCollection(Of View_Entrega_Futura_Historico)(Consulta_Base.ToList())

                               Dim Lista_Transacao = From Historico In Lista_Historico Select Historico.Numero_Linha Distinct

                               If Lista_Transacao.Count > 0 Then

                                   For Each Numero_Transacao In Lista_Transacao

                                       Dim Historico_Transacao = (From Historico In Lista_Historico Where Historico.Numero_Linha = Numero_Transacao).ToList

                                       If Historico_Transacao.Count > 0 Then
                                           Historico_Transacao.Last.Concluido = False
                                       End If

                                   Next

                               End If

                           End Using

                       End Sub)
        Catch ex As Exception
            ' Query errors come back through Await and are shown here. Lista_Historico then keeps
            ' its previous value.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub UC_Movimento_Prod_Serv_VEF_Historico_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Handled is set first and reset for other keys, so only Escape is consumed.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                ' Escape does nothing while the back button is disabled.
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' The callback runs after the hide and focuses _Retorno_Foco, which must not be Nothing.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)

    End Sub

End Class
