Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class Tela_Recebimento_Avulso

    ''' <summary>The margin that puts a panel of the size given in the middle of the screen (none where the screen is smaller).</summary>
    Private Function Margem_Centralizada(Largura As Double, Altura As Double) As Thickness
        Dim Horizontal = Math.Max((Tela_Raiz.ActualWidth - Largura) / 2, 0)
        Dim Vertical = Math.Max((Tela_Raiz.ActualHeight - Altura) / 2, 0)
        Return New Thickness(Horizontal, Vertical, Horizontal, Vertical)
    End Function

    ''' <summary>Where the customer's accounts received are shown: centred.</summary>
    Private ReadOnly Property Centraliza_Conta_Financeiro_Cliente As Thickness
        Get
            Return Margem_Centralizada(880, 500)
        End Get
    End Property

    ''' <summary>Where a receipt is shown: centred.</summary>
    Private ReadOnly Property Centraliza_Recibo As Thickness
        Get
            Return Margem_Centralizada(800, 560)
        End Get
    End Property

    ''' <summary>Where a movement's note is shown: centred.</summary>
    Private ReadOnly Property Centraliza_Nota As Thickness
        Get
            Return Margem_Centralizada(880, 560)
        End Get
    End Property

    ''' <summary>
    ''' Shows the accounts received (by their Ordem, in their order among the accounts, Sub_Seqs) in the accounts
    ''' panel, whose invoice and slip buttons print them; ends when the panel closes. The sequences and counts name
    ''' the accounts as the receipt numbered them; the panel reads the accounts themselves.
    ''' </summary>
    Private Async Function Visualizar_Conta(Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida, Ordens As List(Of Integer),
                                            Sequencias As List(Of Integer), Qtdes_Parcelas As List(Of Integer), Sub_Seqs As List(Of Integer),
                                            Raiz As Grid, Em_Si As Grid, Margem As Thickness, Sequencia_Movimento As Integer,
                                            Primeira_Parcela As Integer) As Task
        Dim Ordem_Parcela = Ordens.Select(Function(O, I) New With {.Ordem = O, .Parcela = If(I < Sub_Seqs.Count, Sub_Seqs(I), Primeira_Parcela + I)}).
            Where(Function(P) P.Ordem <> 0).OrderBy(Function(P) P.Parcela).Select(Function(P) P.Ordem).ToList()
        If Ordem_Parcela.Count = 0 Then Exit Function
        Dim Contas As List(Of View_Financeiro_Contas_Busca)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidas = Contexto.Set(Of View_Financeiro_Contas_Busca)().AsNoTracking().Where(Function(C) Ordem_Parcela.Contains(C.Ordem)).ToList()
            Contas = Ordem_Parcela.Select(Function(O) Lidas.FirstOrDefault(Function(C) C.Ordem = O)).Where(Function(C) C IsNot Nothing).ToList()
        End Using
        Dim Fechou As New TaskCompletionSource(Of Boolean)
        Dim Painel As New Tela_Recebimento_Avulso_Parcelas
        Painel.DataGrid_Resultados.ItemsSource = Contas
        AddHandler Painel.Fechou_Tela, Sub() Fechou.TrySetResult(True)
        Modulo_Animacoes.Exibir_Tela(Painel, Raiz, Em_Si, True, 300, 0, True, Nothing, Margem, True, Nothing)
        Await Fechou.Task
    End Function

    ''' <summary>Shows each receipt given (Recibos by Ordem; 0: none issued) in the receipt screen, one after the other.</summary>
    Private Async Function Visualizar_Recibo(Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida, Ordens_Recibos As List(Of Integer),
                                             Raiz As Grid, Em_Si As Grid, Margem As Thickness) As Task
        For Each Ordem In Ordens_Recibos.Where(Function(O) O <> 0).Distinct().ToList()
            Dim Recibo As New Classe_Financeiro_Recibos(Enumerador.Financeiro.Tela_De_Origem.Movimento, False)
            If Not Recibo.Acha1(Ordem) Then Continue For
            Dim Fechou As New TaskCompletionSource(Of Boolean)
            Dim Tela As New Tela_Financeiro_Recibo(Recibo)
            AddHandler Tela.Unloaded, Sub() Fechou.TrySetResult(True)
            Modulo_Animacoes.Exibir_Tela(Tela, Raiz, Em_Si, True, 300, 0, True, Nothing, Margem, True, Nothing)
            Await Fechou.Task
        Next
    End Function

    ''' <summary>
    ''' The note menu's entry: the sale chosen is read into Controlador_Movimento and its note sending (NF-e, NFC-e)
    ''' is shown over the list; without a sale chosen the user is asked for one.
    ''' </summary>
    Private Sub Enviar_Notas()
        If Controlador.Item_Selecionado Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione uma saída para enviar a sua nota.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, DataGrid_Resultados)
            Exit Sub
        End If
        Controlador.Carrega_Configuracoes_Tela_Recebimento()
        Controlador.Controlador_Movimento.Acha1(Controlador.Item_Selecionado.Ordem, True, False)
        Dim Tela As New Tela_Recebimento_Avulso_Envio_Notas(Controlador.Controlador_Movimento)
        Tela.Exibir(Tela_Raiz, Tela_Em_Si)
    End Sub

    ''' <summary>Shows the note of each movement given in the note screen, the movement read into Controlador_Movimento, one after the other.</summary>
    Private Async Function Visualizar_Notas(Controlador_Movimento As Classe_Movimento_Saida_Tela_Saida, Ordens_Movimentos As Integer(),
                                            Raiz As Grid, Em_Si As Grid, Margem As Thickness) As Task
        For Each Ordem In Ordens_Movimentos.Distinct().ToList()
            If Not Controlador_Movimento.Acha1(Ordem, True, False) Then Continue For
            Dim Fechou As New TaskCompletionSource(Of Boolean)
            Dim Tela As New Tela_Enviar_NFe(Raiz, Em_Si, Enumerador.Movimento.Identificacao_Documento.NFe)
            Tela.Controlador = Controlador_Movimento.Controlador_Movimento_NFe
            AddHandler Tela.Fechou_tela, Sub() Fechou.TrySetResult(True)
            Modulo_Animacoes.Exibir_Tela(Tela, Raiz, Em_Si, True, 300, 0, True, Nothing, Margem, True, Nothing)
            Await Fechou.Task
        Next
    End Function

End Class
