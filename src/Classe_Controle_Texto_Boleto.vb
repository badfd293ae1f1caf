' Prints boletos for receivable rows picked in a grid. Imprimir_Boleto first awaits the
' demonstrativo screen, bound to this instance so the user can edit Texto, and stops if it was
' cancelled. Otherwise it collects the IDs of rows whose account has a boleto, counts the rest,
' shows a circular wait screen and awaits Abrir_Boletos. That method runs the generator inside
' Task.Run with Texto, and the generator's Erro, Concluido and Progresso events feed three
' callbacks that queue UI work on the dispatcher to update progress, close the wait screen, open
' the boletos or list the errors.
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports System.Threading.Tasks
Imports JaltaRio_Classe_Dados
Imports System.Collections
Imports System.Windows
Imports System.Windows.Controls

Public Class Classe_Controle_Texto_Boleto
    Inherits BindableBase

#Region "Propriedades"
    ''' <summary>
    ''' Starts empty; it is sent to the generator as the text parameter of Gerar_Boletos.
    ''' </summary>
    Private _Texto As String = ""
    Public Property Texto() As String
        Get
            Return _Texto
        End Get
        Set(ByVal value As String)
            _Texto = value
            ' Raises the change notification so bindings to Texto refresh.
            Envia_Propriedade_Alterada("Texto")
        End Set
    End Property
#End Region

    Public Async Function Imprimir_Boleto(ByVal Tela_Raiz As Grid,
                                           ByVal Tela_Em_Si As Grid,
                                           ByVal Lista_Contas_DataGrid As IList,
                                           ByVal Retorno_Foco As UIElement) As Task

        'Abre demonstrativo para alterar, e retorna se o botao de imprimir foi clicado
        Dim Result As Boolean = Await UC_Financeiro_Impressao_Boleto.Chamar_Tela_Demonstrativoo(Tela_Raiz, Tela_Em_Si, Me)
        'Cancelado
        If Result = False Then
            ' Cancelling returns before any wait screen or generator is created.
            Exit Function
        End If

        ' Declared before the callbacks so they capture this variable; it is assigned before
        ' generation starts, so the callbacks see the real wait screen.
        Dim Progresso As S9_Funcoes.Espera_Circular = Nothing

        Dim Contas_Nao_Boleto As Integer = 0
        Dim Lista_Contas As New List(Of Integer)

        ' Each item is converted to Classe_Linha_Relatorio_Contas_Receber by the For Each; an item
        ' of another type raises InvalidCastException.
        For Each linha_receber As Classe_Linha_Relatorio_Contas_Receber In Lista_Contas_DataGrid

            If linha_receber Is Nothing Then
                Continue For
            End If

            ' Only checked for Nothing; the boleto object itself is never used here.
            Dim IconeBoleto = linha_receber.Conta_A_Receber.Boleto

            If IconeBoleto Is Nothing Then
                ' Example: with 5 rows of which 2 have no boleto, 3 IDs are sent and the success
                ' warning reports 2 ignored accounts.
                Contas_Nao_Boleto += 1
                Continue For
            End If

            Lista_Contas.Add(linha_receber.ID_Conta_Receber)
        Next

        Dim Callback_Erro As Action(Of List(Of String)) =
            Sub(Erros As List(Of String))
                ' Gerar_Boletos runs inside Task.Run, so its events can arrive off the UI thread;
                ' the UI work is queued on the dispatcher.
                Application.Current.Dispatcher.BeginInvoke(
                    Sub()
                        'Retira Espera_Circular
                        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Progresso, 50, 0, True, Nothing, False, Nothing)

                        ' The wait screen is hidden whenever Erro fires, and the dialog appears
                        ' only if the list has entries.
                        If Erros.Count > 0 Then
                            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                      "Ocorreram os seguintes erros:" & vbCrLf & vbCrLf & String.Join(vbCrLf, Erros),
                                                      Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Maximo, Nothing, Retorno_Foco, Nothing,
                                                      "", TextAlignment.Center, False, True, False)
                        End If
                    End Sub)
            End Sub

        Dim Callback_Sucesso As Action(Of S9_Classes.Classe_Gera_Boletos) =
            Sub(Boletos As S9_Classes.Classe_Gera_Boletos)
                Application.Current.Dispatcher.BeginInvoke(
                    Sub()
                        ' The boletos are opened first, then the wait screen is hidden.
                        Boletos.Abrir_Boletos()

                        'Retira Espera_Circular
                        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Progresso, 300, 0, True, Nothing, False, Nothing)

                        ' Skipped rows are reported only on the success path; the error callback
                        ' does not mention them.
                        If Contas_Nao_Boleto > 0 Then
                            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                                      Contas_Nao_Boleto & " conta(s) ignorada(s) por não ser do tipo boleto.",
                                                      Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Maximo, Nothing, Retorno_Foco, Nothing,
                                                      "", TextAlignment.Center, False, True, False)
                        End If
                    End Sub)
            End Sub

        Dim Callback_Progresso As Action(Of Integer, Integer, Integer) =
            Sub(Porcentagem_Concluida As Integer, Posicao_Atual As Integer, Total As Integer)
                Application.Current.Dispatcher.BeginInvoke(
                    Sub()
                        ' Example: arguments 50, 3, 6 show "50%" and "Gerando 3 de 6 boletos.".
                        Progresso.Mensagem.Text = Porcentagem_Concluida & "%"
                        Progresso.Mensagem_Auxilixar.Text = "Gerando " & Posicao_Atual & " de " & Total & " boletos."
                    End Sub)
            End Sub

        ' Created after the callbacks are defined but before generation starts.
        Progresso = New S9_Funcoes.Espera_Circular
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Progresso, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' Completes when Gerar_Boletos returns; work the callbacks queued with BeginInvoke may
        ' still be pending at that point.
        Await Abrir_Boletos(Lista_Contas, Callback_Sucesso, Callback_Erro, Callback_Progresso)

    End Function

    Private Async Function Abrir_Boletos(ByVal Lista_Contas As List(Of Integer),
                                         ByVal Callback_Sucesso As Action(Of S9_Classes.Classe_Gera_Boletos),
                                         ByVal Callback_Erro As Action(Of List(Of String)),
                                         ByVal Callback_Progresso As Action(Of Integer, Integer, Integer)) As Task

        Dim Novo_Gerador As S9_Classes.Classe_Gera_Boletos = S9_Classes.Classe_Gera_Boletos.Novo_Gerador()

        ' All three handlers are attached before Task.Run starts generation, so events raised
        ' while generating reach the callbacks.
        AddHandler Novo_Gerador.Erro, Sub(Erros As List(Of String)) Callback_Erro(Erros)
        ' Concluido carries no data, so the generator itself is handed to the success callback,
        ' which calls Abrir_Boletos on it.
        AddHandler Novo_Gerador.Concluido, Sub() Callback_Sucesso(Novo_Gerador)
        AddHandler Novo_Gerador.Progresso, Sub(Porcentagem_Concluida As Integer, Posicao_Atual As Integer, Total As Integer) Callback_Progresso(Porcentagem_Concluida, Posicao_Atual, Total)

        ' Texto is read when the task starts, after the demonstrativo screen has closed; the
        ' origin screen is always Cadastro_Carnes.
        Await Task.Run(Sub() Novo_Gerador.Gerar_Boletos(Lista_Contas, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Cadastro_Carnes, Me.Texto))
    End Function
End Class
