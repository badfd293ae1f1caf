Imports System.Data.Linq.SqlClient
Imports System.Data.SqlClient
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports System.ComponentModel
Imports System.Xaml
Imports System.Windows.Markup
Imports S9_Classes
Imports JaltaRio_Funcoes
Imports System.Linq.Dynamic
Imports JaltaRioControls.JaltaRioDatePicker
Imports TXTextControl
Imports S9_Boleto.JaltaRio_Boleto

Partial Public MustInherit Class MovementScreenBase
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal

#Region "1 Inicio CamposPropriedades"

#Region "1.7.1 Menu"

#Region "1.7.1.1 Carne"

#End Region

#Region "1.7.1.2 Saida e Orcamento"

#End Region

#Region "1.7.1.3 Transferencia"

#End Region

#Region "1.7.1.4 Menu Inferior"

#End Region

#End Region

#Region "1.7.8 Menu Fiscal"

#End Region

#End Region

End Class

''' <summary>
''' Members the movement screen's pieces call and no piece declares: the fiscal menu host, the
''' save's helpers, the grid entry, the SAT sending, the delete confirmation and the editing hooks.
''' </summary>
Partial Public MustInherit Class MovementScreenBase

#Region "Menu fiscal"
    ''' <summary>Set on the first Loaded, when the fiscal menu is put in its host (a screen is loaded again when it docks).</summary>
    Private _popupVisibleFlag As Boolean

    Public ReadOnly Property Menu_Principal As JaltaRioControls.JaltaRioMenu_Principal Implements ITela_Pai_Menu_Fiscal.Menu_Principal
        Get
            Return Me.Menu_Pai
        End Get
    End Property

    Private ReadOnly Property Tela_Em_Si_Menu_Fiscal As Grid Implements ITela_Pai_Menu_Fiscal.Tela_Em_Si
        Get
            Return Me.Tela_Em_Si
        End Get
    End Property

    Private ReadOnly Property Tela_Raiz_Menu_Fiscal As Grid Implements ITela_Pai_Menu_Fiscal.Tela_Raiz
        Get
            Return Me.Tela_Raiz
        End Get
    End Property

    Private _Menu_Fiscal As Menu_Fiscal_Conteudo

    ''' <summary>The fiscal menu of the screen, made on first use; it takes no keyboard focus from the movement.</summary>
    Public ReadOnly Property Menu_Fiscal As Menu_Fiscal_Conteudo Implements ITela_Pai_Menu_Fiscal.Menu_Fiscal
        Get
            If _Menu_Fiscal Is Nothing Then _Menu_Fiscal = New Menu_Fiscal_Conteudo(Me) With {.Focusable = False}
            Return _Menu_Fiscal
        End Get
    End Property
#End Region

#Region "Gravação"
    ''' <summary>Error and warning backgrounds of the save's dialogs.</summary>
    Protected Shared ReadOnly Tela_Saidas_V2_Cor_Erro As Brush = New SolidColorBrush(Color.FromRgb(&HC6, &H28, &H28))
    Protected Shared ReadOnly Tela_Saidas_V2_Cor_Alerta As Brush = New SolidColorBrush(Color.FromRgb(&HF5, &H7C, &H0))

    ''' <summary>Whether the screen marks the stock effected on writing when the operation effects it on writing.</summary>
    Protected Property Efetivar_Estoque_Automatico As Boolean = True

    ''' <summary>Set while only the customer, or only the financial data, of a movement with an issued note is being changed.</summary>
    Protected _Alterar_Cliente As Boolean
    Protected _Alterar_Inf_Financeira As Boolean

    ''' <summary>The writing's worker, released once the screen was cleared after a writing.</summary>
    Private bw_Gravar As New System.ComponentModel.BackgroundWorker

    ''' <summary>The rows of the movement's items not deleted.</summary>
    Private ReadOnly Property _V_View_Movimento_Prod_Serv As List(Of View_Movimento_Prod_Serv)
        Get
            Return Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados).ToList()
        End Get
    End Property

    ''' <summary>Writes the movement with its items (an error is thrown to the save); True once it is written.</summary>
    Protected Overridable Function Grava_Controlador_Movimento() As Boolean
        Controlador_Movimento.Gravar()
        Retorna_Se_Tem_Alteracao_Dirty = False
        Return Not Controlador_Movimento.Linha_Nova
    End Function

    ''' <summary>
    ''' Once the movement is written by the receipt (Receber) or by an operation that effects its finance on saving
    ''' (Efetivado_Financeiro set by the save), its forms of receipt or payment are written as its settlement (its accounts
    ''' under Movimento.Ordem_Financeiro), as the checkout does after its save.
    ''' </summary>
    Protected Function Efetiva_Financeiro_Gravado() As Task
        If Not (_Iniciado_Receber OrElse Controlador_Movimento.Linha.Efetivado_Financeiro) Then Return Task.CompletedTask
        Controlador_Movimento.Linha.Efetivando_Financeiro = True
        Return Controlador_Movimento.Efetiva_GravaAsync()
    End Function

    ''' <summary>
    ''' Clears the screen for a new movement; False when it stays (the user refused). After a writing the movement written
    ''' stays on the screen: the steps after the writing (Finalizou_Realiza_Gravacao) print it and clear it as the settings say.
    ''' </summary>
    Protected Function Fechar_Tela(Callback As Action, Apos_Gravar As Boolean) As Boolean
        If Not Apos_Gravar AndAlso Not Novo(True) Then Return False
        If Callback IsNot Nothing Then Callback.Invoke()
        Return True
    End Function

    ''' <summary>
    ''' The checks of the movement's fields before writing: the customer's CPF or CNPJ, the issue
    ''' and exit dates and times; each refusal is a Campo_Incorreto.
    ''' </summary>
    Public Class Campos_Validos

        Private ReadOnly _Tela As MovementScreenBase

        Public Sub New(Tela As MovementScreenBase)
            _Tela = Tela
        End Sub

        Private ReadOnly Property Movimento As Movimento
            Get
                Return _Tela.Controlador_Movimento.Linha
            End Get
        End Property

        Private ReadOnly Property Pessoa As Cli_For
            Get
                Return _Tela.Controlador_Movimento.Controlador_Pessoas.Linha
            End Get
        End Property

        Public Sub CPF()
            If Pessoa IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Pessoa.CPF) AndAlso Not Documento_Valido(Pessoa.CPF, 11) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("CPF", "O CPF do " & _Tela.Controlador_Movimento.Titulo_Cli_For.ToLower & " é inválido.")
            End If
        End Sub

        Public Sub CNPJ()
            If Pessoa IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Pessoa.CNPJ) AndAlso Not Documento_Valido(Pessoa.CNPJ, 14) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("CNPJ", "O CNPJ do " & _Tela.Controlador_Movimento.Titulo_Cli_For.ToLower & " é inválido.")
            End If
        End Sub

        Private ReadOnly Property Saida As Classe_Movimento_NFe.Hora_Saida_NFe
            Get
                Return _Tela.Controlador_Movimento.Controlador_Movimento_NFe.Dados_Hora_Saida_NFe
            End Get
        End Property

        Public Sub Data_Emissao()
            If Not Movimento.Data.HasValue Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Data", "Informe a data de emissão.")
        End Sub

        Public Sub Hora_Emissao()
            If Movimento.Data.HasValue AndAlso Movimento.Data.Value > Date.Now.AddDays(1) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Data", "A data de emissão não pode ser futura.")
        End Sub

        Public Sub Data_Saida()
            If Saida.Data_Saida_Sem_Hora.HasValue AndAlso Movimento.Data.HasValue AndAlso Saida.Data_Saida_Sem_Hora.Value.Date < Movimento.Data.Value.Date Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Data_Saida", "A data de saída não pode ser anterior à data de emissão.")
            End If
        End Sub

        Public Sub Hora_Saida()
            If Not Hora_Valida(Saida.Hora_Saida) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Hora_Saida", "A hora de saída é inválida.")
        End Sub

        ''' <summary>An empty time or one of the form hh:mm (or hh:mm:ss).</summary>
        Public Shared Function Hora_Valida(Hora As String) As Boolean
            Dim Valor As TimeSpan
            Return String.IsNullOrWhiteSpace(Hora) OrElse (TimeSpan.TryParse(Hora, Valor) AndAlso Valor >= TimeSpan.Zero AndAlso Valor < TimeSpan.FromDays(1))
        End Function

        ''' <summary>A CPF (11 digits) or CNPJ (14 digits) with its check digits right; punctuation is ignored.</summary>
        Public Shared Function Documento_Valido(Documento As String, Digitos As Integer) As Boolean
            Dim Numeros = New String(If(Documento, "").Where(Function(C) Char.IsDigit(C)).ToArray())
            If Numeros.Length <> Digitos OrElse Numeros.Distinct().Count() = 1 Then Return False
            For Posicao = Digitos - 2 To Digitos - 1
                Dim Soma = 0
                For i = 0 To Posicao - 1
                    Dim Peso = If(Digitos = 11, Posicao + 1 - i, If(Posicao - i > 8, Posicao - i - 7, Posicao - i + 1))
                    Soma += (AscW(Numeros(i)) - 48) * Peso
                Next
                Dim Resto = Soma Mod 11
                Dim Digito = If(Resto < 2, 0, 11 - Resto)
                If Digito <> AscW(Numeros(Posicao)) - 48 Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Refuses items of products with no tax situation (ICMS CST/CSOSN) on a movement of the
        ''' fiscal printer (the printer takes each item's tax numeral from it).
        ''' </summary>
        Public Shared Sub Validar_Modelo_Nota_e_Produto_Utiliza_Impressora_Numeral(Itens As IEnumerable(Of View_Movimento_Prod_Serv))
            If Not Ambiente.Fiscal.Geral.Executando_Fiscal Then Exit Sub
            Dim Servico = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
            Dim Sem_Numeral = Itens.FirstOrDefault(Function(I) I.Tipo <> Servico AndAlso String.IsNullOrWhiteSpace(I.ICMS_CST_CSOSN))
            If Sem_Numeral IsNot Nothing Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("ICMS_CST_CSOSN", "O produto " & Sem_Numeral.Codigo & " - " & Sem_Numeral.Nome & " não tem a situação tributária que a impressora fiscal exige.")
            End If
        End Sub

    End Class
#End Region

#Region "Digita grade"
    ''' <summary>Adds the items typed on the grid entry to the movement, each checked as one typed.</summary>
    Private Sub Adicionar_Itens_Digita_Grade(Lista_Produtos_Grade As System.Collections.ObjectModel.ObservableCollection(Of View_Movimento_Prod_Serv))
        If Lista_Produtos_Grade Is Nothing Then Exit Sub
        Try
            For Each Linha_Item In Lista_Produtos_Grade
                Dim Item = Controlador_Movimento.Controlador_Itens.Instanciar_Linha()
                Item.Linha_Banco_Dados = Linha_Item
                Item.Preco_Unitario_Original = Linha_Item.Preco_Unitario
                Controlador_Movimento.Adiciona_Prod_Serv(Item)
            Next
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual)
        End Try
    End Sub
#End Region

#Region "SAT"
    ''' <summary>Extension point of the sale screens: an exception refuses the sending.</summary>
    Protected Overridable Sub Verificar_Permissao_Enviar_SAT()
        If Not Controlador_Movimento.Controlador_Operacoes.Linha.Permite_Nota Then
            Throw New Exception("A operação selecionada está configurada para não permitir emissão de nota fiscal.")
        End If
    End Sub

    ''' <summary>
    ''' Sends the CF-e SAT as the NFC-e is sent: the movement must be written, not yet synchronised
    ''' while offline, with valid items and no SAT receipt holding an access key.
    ''' </summary>
    Private Sub B_SAT_MouseUp() Handles B_SAT.MouseUp
        If Controlador_Movimento.Linha.Ordem = 0 Then
            Exibir_Dialogo("Atenção", "Encontre ou grave uma " & Controlador_Movimento.Entrada_Saida & ".", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        ElseIf Ambiente.Banco_Dados.Base_OffLine AndAlso Not Controlador_Movimento.Linha.Alteracoes_Offline Then
            Exibir_Dialogo("Atenção", "Essa " & Controlador_Movimento.Entrada_Saida & " já foi sincronizada para a base online, não será possível enviar o SAT.", Retorna_Objeto_Foco_Aba_Atual)
            Exit Sub
        End If

        Try
            Verificar_Permissao_Enviar_SAT()

            Dim Erros_Validacao = Controlador_Movimento.Controlador_Itens.Validar_Itens
            If Erros_Validacao IsNot Nothing AndAlso Erros_Validacao.Count > 0 Then
                UC_Movimento_Erro_Item_Nao_Importado.Exibir(Erros_Validacao, Tela_Raiz, Tela_Em_Si, "Itens incorretos", Retorna_Objeto_Foco_Aba_Atual)
                Exit Sub
            End If

            If Modulo_Movimento_Saida.SAT_Autorizado(Me, Controlador_Movimento) Then Exit Sub

            Dim Container_Raiz As Grid = Tela_Raiz
            Dim Container_Em_Si As Grid = Tela_Em_Si
            If Tela_Atalho IsNot Nothing AndAlso Tela_Raiz.Children.Contains(Tela_Atalho) Then
                Container_Raiz = Tela_Atalho.Tela_Raiz
                Container_Em_Si = Tela_Atalho.Tela_Em_Si
            End If
            Dim Movimento_SAT As Tela_Enviar_SAT = Instancia_Tela_Enviar_SAT(Container_Raiz, Container_Em_Si)
            Movimento_SAT.Controlador = Controlador_Movimento.Controlador_Movimento_SAT
            Modulo_Animacoes.Exibir_Tela(Movimento_SAT, Container_Raiz, Container_Em_Si, CallBack:=AddressOf Movimento_SAT.Enviar_CFe)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual)
        End Try
    End Sub

    ''' <summary>The interface's CF-e SAT sending is the SAT button's.</summary>
    Public Sub Chamar_Enviar_SAT() Implements ITela_Movimento.Enviar_SAT
        B_SAT_MouseUp()
    End Sub

    ''' <summary>
    ''' The SAT menu's query, cancel, consumer data, XML exports, extract and e-mail are the sale screens' shared
    ''' routines (Modulo_Movimento_Saida), as on the checkout.
    ''' </summary>
    Private Sub B_SAT_Consultar_MouseUp() Handles B_SAT_Consultar.MouseUp
        Modulo_Movimento_Saida.Consultar_SAT(Me, Controlador_Movimento)
    End Sub

    Private Sub B_SAT_Cancelar_MouseUp() Handles B_SAT_Cancelar.MouseUp
        Modulo_Movimento_Saida.Cancelar_SAT(Me, Controlador_Movimento)
    End Sub

    Private Sub B_SAT_Exportar_XML_Suporte_MouseUp() Handles B_SAT_Exportar_XML_Suporte.MouseUp, B_SAT_Exportar_XML_Distribuicao.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_SAT(Me, Controlador_Movimento, False)
    End Sub

    Private Sub B_SAT_Exportar_XML_Distribuicao_Cancelamento_MouseUp() Handles B_SAT_Exportar_XML_Distribuicao_Cancelamento.MouseUp
        Modulo_Movimento_Saida.Exportar_XML_SAT(Me, Controlador_Movimento, True)
    End Sub

    Private Sub B_SAT_Dados_Cliente_MouseUp() Handles B_SAT_Dados_Cliente.MouseUp
        If Modulo_Movimento_Saida.SAT_Autorizado(Me, Controlador_Movimento) Then Exit Sub
        If Controlador_Movimento.Controlador_Cli_For.Linha.Cliente_Balcao Then
            Edita_Cli_Balcao(Sub() Retorna_Objeto_Foco_Aba_Atual()?.Focus())
        Else
            Edita_Cli_For(Sub() Retorna_Objeto_Foco_Aba_Atual()?.Focus())
        End If
    End Sub

    Private Sub B_SAT_Danfe_MouseUp() Handles B_SAT_Danfe.MouseUp
        Modulo_Movimento_Saida.Exibir_Tela_SAT(Me, Controlador_Movimento, AddressOf Instancia_Tela_Enviar_SAT)?.Imprimir_Danfe()
    End Sub

    Private Sub B_SAT_Email_MouseUp() Handles B_SAT_Email.MouseUp
        Modulo_Movimento_Saida.Exibir_Tela_SAT(Me, Controlador_Movimento, AddressOf Instancia_Tela_Enviar_SAT)?.B_Email_Click()
    End Sub
#End Region

#Region "Apagar"
    ''' <summary>The answer to the delete confirmation: "Sim" deletes the movement (its stock and financial effects stay) and clears the screen.</summary>
    Private Sub OnDialogCompletedAsync(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
        RemoveHandler Dialogo.Dialogo_Concluido, AddressOf OnDialogCompletedAsync
        If e.Botao_Clicado <> "Sim" Then Exit Sub
        Try
            Gravar_Log_Apagar()
            Controlador_Movimento.Apagar_Linha()
            Controlador_Movimento.Nova_Linha()
            Novo(False)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Retorna_Objeto_Foco_Aba_Atual)
        End Try
    End Sub
#End Region

#Region "Abas e cliques"
    ''' <summary>The tab animation ended: another tab switch may run (Aumentar_Aba).</summary>
    Private Sub Duplo_Click_Animacao_Completed(sender As Object, e As EventArgs)
        _Animacao_Tamanho = Nothing
    End Sub

    ''' <summary>The mouse left an element clicked once: a new click on it counts again.</summary>
    Private Sub Mouse_Deixou_Obj(sender As Object, e As MouseEventArgs)
        Dim Elemento = DirectCast(sender, FrameworkElement)
        RemoveHandler Elemento.MouseLeave, AddressOf Mouse_Deixou_Obj
        _Dicionario_Elementos.Remove(Elemento)
    End Sub

    ''' <summary>Shows the customer's photo on the customer detail.</summary>
    Private Sub Mostra_Foto_Cliente()
        Mostra_Foto_Cliente(_Detalhe_Cliente.Foto_Cabecalho, _Detalhe_Cliente.Grid_Foto_Cabecalho)
    End Sub

    ''' <summary>The photos of the movement's customers.</summary>
    Private ReadOnly Fotos_Cli_For As New Classe_Cli_For_Fotos

    ''' <summary>A customer registered from the movement becomes its customer.</summary>
    Public Sub Adicionar_Cli_For(Cli_For As Cli_For)
        If Cli_For Is Nothing Then Exit Sub
        Controlador_Movimento.Inicia_Cli_For(Cli_For.Ordem)
    End Sub

    ''' <summary>The object the item recalculation of a discount reports to: the screen itself.</summary>
    Protected Function Retorna_Objeto_Evento() As Object
        Return Me
    End Function

    ''' <summary>Shows the stock effect tabs of the movement read.</summary>
    Protected Sub Atualiza_Status_Aba_Estoque_Efetivado()
        Mostra_Oculta_Efetivacao()
    End Sub

    ''' <summary>Writes a line of the movement screen's log (the movement's key).</summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Movimento, Tela_Enum, Tipo,
                                      Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, Controlador_Movimento.Linha.Ordem, 0,
                                      "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
#End Region

#Region "Editar"
    ''' <summary>Extension point: runs before another movement is read for editing.</summary>
    Protected Overridable Sub Antes_Editar(Valor_Localizar As Object, Volta_Primeira_Aba As Boolean, Procura_Codigo As Object)
        Retorna_Se_Tem_Alteracao_Dirty = False
    End Sub

    ''' <summary>Extension point: runs after a movement was read for editing; the base shows its items tab.</summary>
    Protected Overridable Sub Depois_Editar()
        Aumentar_Aba(Abas_Movimento.Prod_Serv, True)
    End Sub

    ''' <summary>Tells the screens this one holds that it now edits another movement.</summary>
    Protected Sub Envia_Evento_Edicao_Recursiva(Tela As MovementScreenBase)
        Envia_Propriedade_Alterada("Controlador_Movimento")
    End Sub

    ''' <summary>Corporate edition: the fiscal documents the movement read references are read again.</summary>
    Protected Overridable Sub Inicializa_Vinculo()
        Controlador_Movimento.Controlador_Documentos_Fiscais_Referenciados.Ordem_Movimento = Controlador_Movimento.Linha.Ordem
    End Sub

    ''' <summary>A movement with a bank slip gets its receipt tab ready to show the slip's status.</summary>
    Protected Overridable Sub Verificar_Status_Boleto()
        If Controlador_Movimento.Linha.Status_Boleto Then Prepara_Aba_Financeiro()
    End Sub

    ''' <summary>Mobile edition: the receipt of the movement read is prepared at once.</summary>
    Protected Overridable Sub Zela_Recibo_Carregado()
        Prepara_Aba_Financeiro()
    End Sub

    ''' <summary>A fiscal coupon left open is cancelled before a new movement; the base screen prints none.</summary>
    Protected Overridable Function Cancela_Cupom_Fiscal_Se_Aberto() As Boolean
        Return True
    End Function

    ''' <summary>A pre-sale or DAV made the fiscal sale; the base screen makes none.</summary>
    Protected Overridable Sub Transforma_Movimento_Em_Venda_Fiscal()
    End Sub

    ''' <summary>The screens shown once a movement starts: its items tab, or the customer's data when the screen asks for them first.</summary>
    Protected Overridable Sub Exibir_Telas_Apos_Iniciar_Movimento()
        Aumentar_Aba(Abas_Movimento.Prod_Serv)
    End Sub
#End Region

#Region "Espera e tarefas"
    Private _Espera_Detalhada As Espera_Circular

    ''' <summary>Shows the screen's wait indicator with a title and a detail line (an item's code, a document's number) while a long job runs.</summary>
    Public Sub Mostrar_Espera_Detalhada(Texto As String, Optional Detalhe As Object = Nothing)
        If _Espera_Detalhada Is Nothing Then
            _Espera_Detalhada = New Espera_Circular
            Modulo_Animacoes.Exibir_Tela(_Espera_Detalhada, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
        _Espera_Detalhada.Mensagem.Text = Texto
        _Espera_Detalhada.Mensagem_Auxilixar.Text = If(Detalhe Is Nothing, "", Detalhe.ToString())
    End Sub

    ''' <summary>Hides the wait indicator of Mostrar_Espera_Detalhada.</summary>
    Public Sub Fechar_Espera_Detalhada()
        If _Espera_Detalhada Is Nothing Then Exit Sub
        Modulo_Animacoes.Ocultar_Tela(_Espera_Detalhada, 200, 0, True, Nothing, False)
        _Espera_Detalhada = Nothing
    End Sub

    ''' <summary>
    ''' Runs the action once the screen has drawn what it shows now (the wait indicator): it is queued
    ''' on the screen's dispatcher; an exception of the action comes out at the Await.
    ''' </summary>
    Public Function Executar_Acao_Assincrona(Acao As Action) As Task
        Return Dispatcher.InvokeAsync(Acao, System.Windows.Threading.DispatcherPriority.Background).Task
    End Function

    ''' <summary>Shows the wait indicator, runs the function as Executar_Acao_Assincrona does, hides the indicator and gives the result.</summary>
    Public Async Function Executar_Funcao_Assincrona_Aguarde(Of T)(Funcao As Func(Of T)) As Task(Of T)
        Mostrar_Espera_Detalhada("Aguarde...")
        Try
            Return Await Dispatcher.InvokeAsync(Funcao, System.Windows.Threading.DispatcherPriority.Background).Task
        Finally
            Fechar_Espera_Detalhada()
        End Try
    End Function

    ''' <summary>Reads the movement of the key again on the screen (after a change made elsewhere); with Descartar_Alteracoes the screen's unsaved changes are dropped.</summary>
    Public Sub Reabrir_Movimento(Ordem As Integer, Optional Volta_Primeira_Aba As Boolean = True, Optional Descartar_Alteracoes As Boolean = False)
        If Descartar_Alteracoes Then Controlador_Movimento.Movimento_Alterado = False
        Editar(Ordem, Volta_Primeira_Aba, 0, True)
    End Sub
#End Region

End Class
