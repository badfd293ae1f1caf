' A user control for unreceived protests, bound to a controller taken from the grandparent screen
' in the same way as its sibling notice controls. Configurar sets the parent and then the
' DataContext, in that order, because the Controlador getter reads Tela_Pai. Origem_Clicada turns
' a clicked row's origin code into the matching linked detail screen and shows it over the
' grandparent's root screen. When the grid is re-sorted, the Cliente column's template changes to
' highlight whichever field it is sorted by.
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Tipos_Protesto_Nao_Recebidos

    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Protestos_Vazio

    Public ReadOnly Property Tela_Pai As UC_Telas_Financeiro

    Dim WithEvents _Controlador As S9_Classes.Classe_Aviso_Protestos_Nao_Recebidos

    Private _Espera_Circular As New Espera_Circular
    Dim _Quantidade_Registros_Originais As Long = 0
    Private _Inicializado As Boolean = False

#Region "Auxiliares"

    Public ReadOnly Property Controlador As S9_Classes.Classe_Aviso_Protestos_Nao_Recebidos
        Get
            ' The controller is fetched once and cached. Tela_Pai must be set first, or this chain
            ' throws.
            If _Controlador Is Nothing Then
                _Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Protestos_Nao_Recebidos
            End If
            Return _Controlador
        End Get
    End Property

#End Region

    Public Sub Configurar(Tela_Pai As UC_Telas_Financeiro)
        ' Assigns the backing field of the ReadOnly Tela_Pai property.
        Me._Tela_Pai = Tela_Pai

        DataContext = Controlador

    End Sub

    ''' <summary>
    ''' Compares the row's Tela_Origem with codes read through Ex_Enumeradores.Ler_Codigo. Each
    ''' match builds a link screen from Ordem_Conta and shows it with the same Exibir_Tela
    ''' arguments, and a code matching no case opens nothing.
    ''' </summary>
    Private Sub Origem_Clicada(sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item_Transportar As View_Financeiro_Cobranca_Passos = e.Item

        Select Case Item_Transportar.Tela_Origem

            ' Cash-desk and treasury origins open the financial-account link screen.
            Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Caixa),
                 Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Tesouraria)

                Dim Tela_Conta = New Tela_Link_Financeiro_Contas(Item_Transportar.Ordem_Conta, True, False, False, False)
                Modulo_Animacoes.Exibir_Tela(Tela_Conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Bank account, savings and card origins open the same financial-account screen, with
            ' the same arguments as the case above.
            Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Conta_Bancaria),
                Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Conta_Poupanca),
                 Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Cartao)

                Dim Tela_Conta = New Tela_Link_Financeiro_Contas(Item_Transportar.Ordem_Conta, True, False, False, False)
                Modulo_Animacoes.Exibir_Tela(Tela_Conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' The Banco origin opens Tela_Link_Caixa instead, passing False as its second
            ' argument.
            Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Banco)

                Dim Tela_Conta = New Tela_Link_Caixa(Item_Transportar.Ordem_Conta, False)
                Modulo_Animacoes.Exibir_Tela(Tela_Conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Movimento)

                ' For movement origins, Ordem_Conta identifies the financial record. The parent's
                ' controller first resolves the movement order that Tela_Link_Movimento needs.
                Dim Ordem_Mov = Tela_Pai.Tela_Pai.Controlador.Retorna_Ordem_Movimento_Referente_Financeiro(Item_Transportar.Ordem_Conta)
                Dim Tela_Conta = New Tela_Link_Movimento(Ordem_Mov, True, False)
                Modulo_Animacoes.Exibir_Tela(Tela_Conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Client cheques and client vouchers both open the client-credit link screen.
            Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Cheque_Cliente),
                Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Vale_Cliente)

                Dim Tela_Conta = New Tela_Link_Credito_Cliente(Item_Transportar.Ordem_Conta, True, True)
                Modulo_Animacoes.Exibir_Tela(Tela_Conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Conta_Caderno origins open their own link screen.
            Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Conta_Caderno)

                Dim Tela_Conta = New Tela_Link_Conta_Caderno(Item_Transportar.Ordem_Conta, True)
                Modulo_Animacoes.Exibir_Tela(Tela_Conta, Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        End Select

    End Sub

    Private Sub UC_Tipos_Protesto_Nao_Recebidos_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' F1 is consumed here. Any other key has Handled reset to False so that it continues
        ' routing.
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Grade_Avisos(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Persists per instance, so only the first Loaded event passes.
        Static Protegido As Boolean = False

        If Protegido Then
            Exit Sub
        Else
            Protegido = True
        End If

    End Sub

    Public Async Sub Atualizar_Grid(Configuracoes_Funcionarios As S9_Classes.Classe_Funcionarios_Configuracoes_Avisos)
    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log, Optional Buscados As String = "")
        ' Logs under Contas_Receber_Pagar at Detalhe level, using the current branch's Ordem.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Contas_Receber_Pagar, Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Detalhe, Descricao, 0, 0, Buscados, S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

    ''' <summary>
    ''' Only template columns whose header is exactly "Cliente" are affected. For example, sorting
    ''' by "Codigo_Cliente" applies the code-highlighting template, while any other sort path
    ''' applies the name-highlighting one.
    ''' </summary>
    Private Sub Lista_Detalhes_Alterou_Ordenacao(coluna As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles Lista.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then

            Dim coluna_template As JaltaRioControls.JaltaRioDataGridColuna_Template = e.Coluna
            If e.Coluna.Header = "Cliente" Then
                If e.SortMemberPath = "Codigo_Cliente" Then
                    ' FindResource throws if the key is not found among the resources in scope.
                    coluna_template.CellTemplate = FindResource("Template_Cliente_Destaque_Codigo")
                Else
                    coluna_template.CellTemplate = FindResource("Template_Cliente_Destaque_Nome")
                End If
            End If

        End If

    End Sub

End Class
