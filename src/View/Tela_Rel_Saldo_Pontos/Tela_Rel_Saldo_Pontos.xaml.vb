' Builds and opens a points-balance report from the screen's DataContext, which must be a
' Relatorio_Saldo_PontosViewModel. Imprimir_Relatorio reads the branch filter, current date,
' report rows and points-per-real rate from it to fill a Relatorio_Fidelidade_Saldo layout.
' Ocorreu_Erro shows an exception's message in a modal dialog tied to the print button. Escape
' closes the screen through its header, and loading puts focus on the branch filter.
Imports System.ComponentModel
Imports System.Data
Imports System.Windows
Imports JaltaRio_Funcoes.Observable
Imports JaltaRio_Funcoes.JaltaRio.ViewModel
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classes.Relatorios_Fidelidade.ViewModel
Imports S9_Classe_Dados.Util
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports System.Windows.Input

Namespace View.Tela_Rel_Saldo_Pontos
Partial Public Class Tela_Rel_Saldo_Pontos
    Inherits JaltaRioTela_Acoplavel
    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
    End Sub

    Private Sub Imprimir_Relatorio()
        Dim vm = DirectCast(DataContext, Relatorio_Saldo_PontosViewModel)
        Dim Data_Atual As Date? = vm.Data_Atual
        Dim Sup As String
        Dim Rel As New Relatorio_Fidelidade_Saldo
        Sup = "0 - Todas"
        ' A Chave_Unica of zero means no branch was chosen, so the label stays "0 - Todas";
        ' otherwise it reads key, dash and description, such as "3 - Centro".
        If vm.Detalhe_Filial.Chave_Unica <> 0 Then
            Sup = vm.Detalhe_Filial.Chave_Unica & " - " & vm.Detalhe_Filial.Detalhe
        End If
        Rel.Empresa.Text = Ambiente.Sistema.Nome_Empresa
        Rel.L_Filial.Text = Sup
        Rel.Data_Inicial.Value = Data_Atual
        Rel.Data.Value = Data_Atual
        Rel.Hora.Value = Data_Atual
        Dim VALORES = ToObservableCollection(Of Classe_Relatorio_Fidelidade_Saldo)(vm.Lista_Relatorio)
        ' The points total adds Quantidade_Disponivel over every report row; an empty list gives
        ' zero.
        Dim valor As Decimal = VALORES.Select(Function(L) L.Quantidade_Disponivel).Sum()
        ' The zero check avoids dividing by zero; for example, 500 points at 100 points per real
        ' gives a credit of 5.
        Rel.Valor_Credito.Value = If(vm.Pontos_Para_Um_Real = 0, 0, (valor / vm.Pontos_Para_Um_Real))
        Relatorio.Aplica_Imagem(Rel.Imagem, Rel.Imagem.Location, Rel.Imagem.Size)
        Log.Log.Escrever(Log.[Enum].Modulo.Sistema, Log.[Enum].Telas.Relatorio_Lista_Cheques, Log.[Enum].Acao_INTERMEDIARIO.Impressora, "")
        Relatorio.Abrir(vm.Lista_Relatorio, Rel, True, Nothing, Nothing, "Shop Control 9", False)
    End Sub

    Private Sub Ocorreu_Erro(ex As Exception)
        Dim Campo As FrameworkElement
        Dim mensagem As String = ex.Message
        Campo = Me.BImprimir
        ' Only an exception of exactly the Campo_Corporate type gets the standard corporate
        ' message; subclasses keep their own text.
        If GetType(Campo_Corporate).Equals(ex.GetType()) Then
            mensagem = Ambiente.Sistema.Mensagem_Padrao_Para_Corporate_Relatorio
        End If
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEIA_TELA, Nothing, BImprimir, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Sub Tela_Relatorio_Resumo_Producao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                Me.Cabecalho.Fechar()
                ' Marking the key handled stops Escape from reaching further handlers once the
                ' screen is closing.
                e.Handled = True
        End Select
    End Sub

    Private Sub Tela_Relatorio_Resumo_Producao_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.Busca_Filial_Filtro.Focus()
    End Sub
End Class
End Namespace
