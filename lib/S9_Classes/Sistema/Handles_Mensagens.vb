Imports System.ComponentModel
Imports System.Windows.Threading

''' <summary>
''' Keeps a notice panel up to date: a Pesquisar_* queries the notice through its controller (Controlador, set by the
''' panel) and queries it again every Intervalo until Desconectar. When the user picks a row of the notice (the
''' controller's Parcela_Selecionada, Cheque_Selecionado or Item_Selecionado), its key is kept (Contagem_Transacao,
''' Codigo_Talao, Codigo_Contagem, Codigo_Solicitacao, or the event's Cod1) and solicita_interacao_tela asks the
''' panel to open the row.
''' </summary>
Public Class Handles_Mensagens

    Public Class Interacoes_Args
        Inherits EventArgs

        ''' <summary>The code of the chosen row (a number or code, as text).</summary>
        Public Property Cod1 As String
    End Class

    Public Event solicita_interacao_tela(tela As Telas, e As Interacoes_Args)

    ''' <summary>How often a connected notice is queried again.</summary>
    Public Shared Property Intervalo As TimeSpan = TimeSpan.FromMinutes(2)

    Private Shared ReadOnly Propriedades_Selecao As String() = {"Parcela_Selecionada", "Cheque_Selecionado", "Item_Selecionado"}

    Private WithEvents _Relogio As DispatcherTimer
    Private _Observado As INotifyPropertyChanged
    Private _Tela As Telas
    Private _Pesquisando As Boolean

    Public Property Controlador As Object
    Public Property Contagem_Transacao As Object
    Public Property Codigo_Talao As Object
    Public Property Codigo_Contagem As Object
    Public Property Codigo_Solicitacao As Object

    Public Sub Pesquisar_Contas_Receber()
        Conectar(Telas.FIN_CONTAS)
    End Sub

    Public Sub Pesquisar_Cartoes_Nao_Recebidos()
        Conectar(Telas.FIN_CONTAS)
    End Sub

    Public Sub Pesquisar_Cheques_Depositar()
        Conectar(Telas.FIN_CHEQUES)
    End Sub

    Public Sub Pesquisar_Tipos_Protesto_Nao_Recebidos()
        Conectar(Telas.FIN_CONTAS)
    End Sub

    Public Sub Pesquisar_Contagens()
        Conectar(Telas.EST_CONTAGENS)
    End Sub

    Public Sub Pesquisar_Pedidos()
        Conectar(Telas.ESC_PEDIDOS)
    End Sub

    Public Sub Pesquisar_Produtos_Sem_Estoque()
        Conectar(Telas.EST_CONTAGENS)
    End Sub

    Public Sub Pesquisar_Aniversariantes_Contatos()
        Conectar(Telas.ESC_CLIENTES)
    End Sub

    Public Sub Pesquisar_Contatos_Alheios_Pendentes()
        Conectar(Telas.ESC_CLIENTES)
    End Sub

    Public Sub Pesquisar_Mensagens_Nao_lidas()
        Conectar(Telas.ESC_CLIENTES)
    End Sub

    Public Sub Pesquisar_Telas_Sistemas_Pendentes()
        Conectar(Telas.SIS_SOLICITACOES)
    End Sub

    ''' <summary>Stops querying the notice and watching its rows.</summary>
    Public Sub Desconectar()
        If _Relogio IsNot Nothing Then _Relogio.Stop()
        _Relogio = Nothing
        If _Observado IsNot Nothing Then RemoveHandler _Observado.PropertyChanged, AddressOf Controlador_PropertyChanged
        _Observado = Nothing
    End Sub

    Private Sub Conectar(Tela As Telas)
        Desconectar()
        _Tela = Tela
        _Observado = TryCast(Controlador, INotifyPropertyChanged)
        If _Observado IsNot Nothing Then AddHandler _Observado.PropertyChanged, AddressOf Controlador_PropertyChanged
        If TypeOf Controlador Is IClasse_Aviso Then
            Atualizar()
            _Relogio = New DispatcherTimer With {.Interval = Intervalo}
            _Relogio.Start()
        End If
    End Sub

    Private Sub Relogio_Tick(sender As Object, e As EventArgs) Handles _Relogio.Tick
        Atualizar()
    End Sub

    ''' <summary>Queries the notice again (one query at a time); a failed query waits for the next turn.</summary>
    Private Async Sub Atualizar()
        Dim Aviso = TryCast(Controlador, IClasse_Aviso)
        If Aviso Is Nothing OrElse _Pesquisando Then Exit Sub
        _Pesquisando = True
        Try
            Await Aviso.Atualizar_Aviso()
        Catch ex As Exception
            Diagnostics.Trace.WriteLine(ex.Message)
        Finally
            _Pesquisando = False
        End Try
    End Sub

    Private Sub Controlador_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If Not Propriedades_Selecao.Contains(e.PropertyName) Then Exit Sub
        Dim Propriedade = sender.GetType().GetProperty(e.PropertyName)
        Dim Item = If(Propriedade Is Nothing, Nothing, Propriedade.GetValue(sender, Nothing))
        If Item Is Nothing Then Exit Sub
        Solicitar(Item)
    End Sub

    ''' <summary>Keeps the key of the chosen row and asks the panel to open it.</summary>
    Public Sub Solicitar(Item As Object)
        Dim Ordem = Valor(Item, "Ordem")
        Dim Codigo = If(Valor(Item, "Numero"), If(Valor(Item, "Codigo"), Ordem))
        Select Case _Tela
            Case Telas.FIN_CONTAS : Contagem_Transacao = If(Valor(Item, "Ordem_Conta"), Ordem)
            Case Telas.FIN_CHEQUES : Codigo_Talao = Ordem
            Case Telas.EST_CONTAGENS : Codigo_Contagem = Codigo
            Case Telas.SIS_SOLICITACOES : Codigo_Solicitacao = Ordem
        End Select
        RaiseEvent solicita_interacao_tela(_Tela, New Interacoes_Args With {.Cod1 = If(Codigo Is Nothing, "", CStr(Codigo))})
    End Sub

    Private Shared Function Valor(Item As Object, Nome As String) As Object
        Dim Propriedade = Item.GetType().GetProperty(Nome)
        Return If(Propriedade Is Nothing, Nothing, Propriedade.GetValue(Item, Nothing))
    End Function

End Class
