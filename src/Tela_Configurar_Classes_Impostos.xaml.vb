' Drives a wizard-style WPF screen that edits one tax-class operation line, using the controller
' borrowed from its parent screen. Configura must run before the first Loaded event: it takes the
' parent's controller, pulls the step user controls out of Slider_Passos, chooses the ICMS CST or
' CSOSN panel and creates the dirty checker that Loaded then starts. Previous/Next and
' PageUp/PageDown walk the outer steps and each step's inner slider, and every step change
' re-derives the product and service panels from the line's CFOP orders. Saving validates the
' line, maps each validation exception to a control to highlight, checks permission, then writes,
' re-reads and logs the line.
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Ex_Controle_Menu
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao

Public Class Tela_Configurar_Classes_Impostos
    Implements ITela_Pai_Menu_Fiscal

#Region " Variaveis "

    ''' <summary>
    ''' Re-entrancy guard for Validar. It is set while a validation runs or while its error dialog
    ''' is open, so a second save attempt returns False at once instead of stacking dialogs. It is
    ''' cleared on success or when the dialog finishes.
    ''' </summary>
    Private _Validando As Boolean = False
    ''' <summary>
    ''' Set to True only at the very end of Configura, so it reports whether the step controls, the
    ''' controller and the dirty checker are all in place.
    ''' </summary>
    Private _Configurado As Boolean
    Public ReadOnly Property Configurado As Boolean
        Get
            Return _Configurado
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub


    Private _Nao_Validar As Boolean = False
    Public Property Nao_Validar As Boolean
        Get
            Return _Nao_Validar
        End Get
        Set(ByVal Value As Boolean)
            _Nao_Validar = Value
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so that _DChecker_DirtyChanged can toggle the save button. It is created
    ''' in Configura and watches the inputs under Grid_Host.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    ''' <summary>
    ''' After Configura runs, this is the same instance as the parent screen's controller. The
    ''' operation line edited here is reached through its Controlador_Operacoes.
    ''' </summary>
    Private _Controlador As Classe_Classe_Imposto
    Public Property Controlador As Classe_Classe_Imposto
        Get
            Return _Controlador
        End Get
        Set(ByVal value As Classe_Classe_Imposto)
            _Controlador = value
        End Set
    End Property

    Private _Tela_Pai As Tela_Classes_Impostos
    Public ReadOnly Property Tela_Pai As Tela_Classes_Impostos
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Step panels fetched from Slider_Passos in Configura. They stay Nothing until then, so every
    ''' navigation, validation and focus method depends on Configura having run.
    ''' </summary>
    Private _UC_Classes_Impostos_Operacao As UC_Classes_Impostos_Operacao
    Private _UC_Classes_Impostos_Imposto As TaxClassTaxesScreen
    Private _UC_Classes_Impostos_PIS_COFINS As UC_Classes_Impostos_PIS_COFINS
    Private _UC_Classes_Impostos_Outros_Impostos As UC_Classes_Impostos_Imposto_Outros

    Private _UC_Classes_Impostos_Resumo As UC_Classes_Impostos_Resumo

#End Region

#Region " Armazena Telas "

    ''' <summary>
    ''' Exposes the step panels to other code. Each returns Nothing before Configura.
    ''' </summary>
    Public ReadOnly Property UC_Classes_Impostos_Outros_Impostos As UC_Classes_Impostos_Imposto_Outros
        Get
            Return _UC_Classes_Impostos_Outros_Impostos
        End Get
    End Property

    Public ReadOnly Property UC_Classes_Impostos_Imposto As TaxClassTaxesScreen
        Get
            Return _UC_Classes_Impostos_Imposto
        End Get
    End Property

    Public ReadOnly Property UC_Classes_Impostos_PIS_COFINS As UC_Classes_Impostos_PIS_COFINS
        Get
            Return _UC_Classes_Impostos_PIS_COFINS
        End Get
    End Property

#End Region

#Region " Menu Fiscal "

    Public ReadOnly Property Menu_Fiscal As Menu_Fiscal_Conteudo Implements ITela_Pai_Menu_Fiscal.Menu_Fiscal
        Get
            ' A Static local in an instance property keeps one value per screen instance. The
            ' fiscal menu is built on first access and the same control is returned afterwards,
            ' which lets Loaded add it to its host exactly once.
            Static _Menu_Fiscal As New Menu_Fiscal_Conteudo(Me) With {.Focusable = False}
            Return _Menu_Fiscal
        End Get
    End Property

    ''' <summary>
    ''' Goes through Tela_Pai, so it is usable only after Configura has set it.
    ''' </summary>
    Public ReadOnly Property Menu_Principal As JaltaRioMenu_Principal Implements ITela_Pai_Menu_Fiscal.Menu_Principal
        Get
            Return Tela_Pai.Tela_Busca.Menu_Pai
        End Get
    End Property

    ''' <summary>
    ''' Explicit interface implementation that exposes the XAML grid of the same name to the fiscal
    ''' menu contract.
    ''' </summary>
    Private ReadOnly Property ITela_Pai_Menu_Fiscal_Tela_Em_Si As Grid Implements ITela_Pai_Menu_Fiscal.Tela_Em_Si
        Get
            Return Tela_Em_Si
        End Get
    End Property

    Private ReadOnly Property ITela_Pai_Menu_Fiscal_Tela_Raiz As Grid Implements ITela_Pai_Menu_Fiscal.Tela_Raiz
        Get
            Return Tela_Raiz
        End Get
    End Property

#End Region

#Region " Configuracao da Tela "
    ''' <summary>
    ''' Grey wait overlay that covers the screen while Editar searches for the record in the
    ''' background.
    ''' </summary>
    Private _Espera_Cinza As New Espera_Cinza

    ''' <summary>
    ''' Must run once before the screen is loaded, because the Loaded handler starts _DChecker and
    ''' focuses a control of _UC_Classes_Impostos_Operacao, and both are set here.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Classes_Impostos)
        Me._Tela_Pai = Tela_Pai

        ' The Simples Nacional tab first takes its position from the branch's Optante_Simples
        ' flag. Configura_ICMS_CSOSN below runs the animation again with a value derived from the
        ' line, so that later value is the one left showing.
        Desce_Aba_Simples_Nacional(Ambiente.Filial_Atual.Instancia.Optante_Simples)
        _Controlador = _Tela_Pai.Controlador
        _Controlador.Controla_Operacoes = True

        ' The step user controls already live inside Slider_Passos and are looked up by type. This
        ' must happen before Configura_ICMS_CSOSN, which reads _UC_Classes_Impostos_Imposto.
        _UC_Classes_Impostos_Operacao = Slider_Passos.Retorna_UserControl(Of UC_Classes_Impostos_Operacao)()
        _UC_Classes_Impostos_Imposto = Slider_Passos.Retorna_UserControl(Of TaxClassTaxesScreen)()
        _UC_Classes_Impostos_Resumo = Slider_Passos.Retorna_UserControl(Of UC_Classes_Impostos_Resumo)()

        _UC_Classes_Impostos_PIS_COFINS = Slider_Passos.Retorna_UserControl(Of UC_Classes_Impostos_PIS_COFINS)()
        _UC_Classes_Impostos_Outros_Impostos = Slider_Passos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_Outros)()

        Configura_ICMS_CSOSN()

        ' The fiscal printer panel is shown and enabled only for output operations.
        ' B_Passo_Anterior_Click reads its IsEnabled to decide whether to skip over it when
        ' stepping back.
        If Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida Then
            _UC_Classes_Impostos_Outros_Impostos.Impostos_Impressora_Fiscal.IsEnabled = True
            _UC_Classes_Impostos_Outros_Impostos.Impostos_Impressora_Fiscal.Visibility = Visibility.Visible
        Else
            _UC_Classes_Impostos_Outros_Impostos.Impostos_Impressora_Fiscal.IsEnabled = False
            _UC_Classes_Impostos_Outros_Impostos.Impostos_Impressora_Fiscal.Visibility = Visibility.Collapsed
        End If

        ' Raises a change notification for Linha on the operations controller once the panels have
        ' been configured.
        Controlador.Controlador_Operacoes.Envia_Propriedade_Alterada("Linha")

        ' The checker is created here but started only in the first Loaded event.
        _DChecker = New DirtyChecker
        _DChecker.Container = Me.Grid_Host

        _Configurado = True
    End Sub
    ''' <summary>
    ''' Shows exactly one of the CST or CSOSN grids on the ICMS panel, decides whether to show the
    ''' PostIt_Classe_Imposto note, and moves the Simples Nacional tab to match. For input
    ''' operations, the line's Impostos_Simples_Nacional flag decides. For any other operation type,
    ''' the line's ICMS_CST_CSOSN code is looked up in the CSOSN list first and the CST list second;
    ''' only when the code is empty or in neither list does the branch CRT decide. Needs Tela_Pai
    ''' and the step panels, so call it only after Configura has set them.
    ''' </summary>
    Public Sub Configura_ICMS_CSOSN()
        Dim UC_Classes_Impostos_Imposto_ICMS = Me._UC_Classes_Impostos_Imposto.Slider_Impostos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_ICMS)()
        Dim Simples_Nacional As Boolean = False
        Dim Mostra_Post_It As Boolean = False

        ' Tela_Pai.Controlador and Controlador are the same object once Configura has copied it.
        If Tela_Pai.Controlador.Controlador_Operacoes.Tipo_Operacao = Enumerador.Tipos_Operacao.Entrada Then
            ' Input operations never show the note, because Mostra_Post_It stays False on this
            ' branch.
            If Tela_Pai.Controlador.Controlador_Operacoes.Linha.Impostos_Simples_Nacional Then
                Simples_Nacional = True
                Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN, True, Visibility.Collapsed, Nothing)
                UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN.IsEnabled = True

                Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CST, False, Visibility.Collapsed, Nothing)
                UC_Classes_Impostos_Imposto_ICMS.Grid_CST.IsEnabled = False
            Else
                Simples_Nacional = False
                Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN, False, Visibility.Collapsed, Nothing)
                UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN.IsEnabled = False

                Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CST, True, Visibility.Collapsed, Nothing)
                UC_Classes_Impostos_Imposto_ICMS.Grid_CST.IsEnabled = True
            End If
        Else
            ' The line already holds a code found in the CSOSN list, so the CSOSN grid is shown.
            ' The note appears when the branch CRT differs from the Nao_Informar code.
            If Not (String.IsNullOrEmpty(Controlador.Controlador_Operacoes.Linha.ICMS_CST_CSOSN)) AndAlso (From CSOSN In Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CSOSN).Instancia.Lista Where CSOSN.Codigo = Controlador.Controlador_Operacoes.Linha.ICMS_CST_CSOSN Select CSOSN).Count > 0 Then
                If Ambiente.Filial_Atual.Instancia.CRT <> Ex_Enumeradores.Ler_Codigo(Enumerador.Codigo_Regime_Tributario.Nao_Informar) Then Mostra_Post_It = True
                Simples_Nacional = True
                Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN, True, Visibility.Collapsed, Nothing)
                UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN.IsEnabled = True

                Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CST, False, Visibility.Collapsed, Nothing)
                UC_Classes_Impostos_Imposto_ICMS.Grid_CST.IsEnabled = False
            ElseIf Not (String.IsNullOrEmpty(Controlador.Controlador_Operacoes.Linha.ICMS_CST_CSOSN)) AndAlso (From CST In Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CST).Instancia.Lista Where CST.Codigo = Controlador.Controlador_Operacoes.Linha.ICMS_CST_CSOSN Select CST).Count > 0 Then
                If Ambiente.Filial_Atual.Instancia.CRT = Ex_Enumeradores.Ler_Codigo(Enumerador.Codigo_Regime_Tributario.Nao_Informar) Then Mostra_Post_It = True
                Simples_Nacional = False
                Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN, False, Visibility.Collapsed, Nothing)
                UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN.IsEnabled = False

                Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CST, True, Visibility.Collapsed, Nothing)
                UC_Classes_Impostos_Imposto_ICMS.Grid_CST.IsEnabled = True
            Else
                ' The code is empty or unrecognised. With a branch CRT equal to 1 the CSOSN grid
                ' is shown; any other CRT shows the CST grid. The note stays hidden in both cases.
                If Ambiente.Filial_Atual.Instancia.CRT = 1 Then
                    Mostra_Post_It = False
                    Simples_Nacional = True
                    Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN, True, Visibility.Collapsed, Nothing)
                    UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN.IsEnabled = True
                    Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CST, False, Visibility.Collapsed, Nothing)
                    UC_Classes_Impostos_Imposto_ICMS.Grid_CST.IsEnabled = False
                Else
                    Mostra_Post_It = False
                    Simples_Nacional = False
                    Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN, False, Visibility.Collapsed, Nothing)
                    UC_Classes_Impostos_Imposto_ICMS.Grid_CSOSN.IsEnabled = False
                    Modulo_Visibilidade.SetVisibilidade_Atual(UC_Classes_Impostos_Imposto_ICMS.Grid_CST, True, Visibility.Collapsed, Nothing)
                    UC_Classes_Impostos_Imposto_ICMS.Grid_CST.IsEnabled = True
                End If
            End If

        End If

        ' Applied once after all branches, so the note's visibility always matches the final
        ' Mostra_Post_It.
        Modulo_Visibilidade.SetVisibilidade_Atual(PostIt_Classe_Imposto, Mostra_Post_It, Visibility.Collapsed, Nothing)

        ' Example: an output line with an empty code, at a branch whose CRT is 1, gets
        ' Simples_Nacional = True and the tab is lowered.
        Desce_Aba_Simples_Nacional(Simples_Nacional)
    End Sub

#End Region

#Region " Tela "

    ''' <summary>
    ''' Loaded can fire again when the screen is re-added to the visual tree. The Static flag, kept
    ''' per instance, limits this work to the first time.
    ''' </summary>
    Private Sub Tela_Classes_Impostos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _Consolidou_Primeria_Vez As Boolean = False

        If _Consolidou_Primeria_Vez Then Exit Sub
        _Consolidou_Primeria_Vez = True

        ' Dirty tracking begins only now, after Configura has prepared the panels.
        _DChecker.Start()

        _UC_Classes_Impostos_Operacao.Operacao.Focus()
        ' Adding Menu_Fiscal a second time would fail in WPF because the element would already
        ' have a parent. This is one more reason for the one-time guard.
        Grid_Host_Menu_Fiscal.Children.Add(Menu_Fiscal)
    End Sub

#End Region

#Region " Gravar "

    Private Sub B_Salvar_Alteracoes_Gravado_Oculto(sender As Object, e As RoutedEventArgs) Handles B_Salvar_Alteracoes.Gravado_Oculto

    End Sub

    ''' <summary>
    ''' Save pipeline raised by B_Salvar_Alteracoes. Setting e.Ocorreu_Erro tells the button the
    ''' save failed. Full validation runs first, and Validar shows its own dialog, so this handler
    ''' just stops when validation fails.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Salvar_Alteracoes.Valida_Gravacao
        e.Ocorreu_Erro = Not Validar(Classe_Classe_Imposto_Operacao.Parte_Validacao.Tudo)

        If e.Ocorreu_Erro Then Exit Sub

        Try

            ' An Ordem of 0 means the line has never been stored, so the permission check asks for
            ' the inclusion right; otherwise it asks for the alteration right. The security
            ' function name also depends on whether the operation is an output or an input.
            Dim Primeiro_Problema As Boolean = _Tela_Pai.Controlador.Controlador_Operacoes.Linha.Ordem = 0

            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, "Classes_Impostos_Saida", "Classes_Impostos_Entrada"), If(Primeiro_Problema, Seguranca.Classe_Segurancas.Tipo_Funcao.Inclusao, Seguranca.Classe_Segurancas.Tipo_Funcao.Alteracao), B_Salvar_Alteracoes, "", True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' Order matters here. The line is written, then the parent's record is searched again
            ' by its Ordem so the controller holds what was stored, and only then is the dirty
            ' checker started again.
            _Tela_Pai.Controlador.Controlador_Operacoes.Gravar_Linha()
            _Tela_Pai.Controlador.Controlador_Operacoes.Pesquisar(_Tela_Pai.Controlador.Linha.Ordem, False)
            _DChecker.Start()

            ' On success, focus goes to the back button.
            e.Objeto_Foco = Me.B_Voltar_Imposto

            ' Logging runs after the re-read, so it reads the values from the controller as they
            ' stand after the save.
            Gravar_Log()

        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dim Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Passo_Anterior, False, "", True, False)
            Dialogo.Name = "Dialogo_Tela_Classes_Impostos_Erro_Nao_Gravado_Geral"

        End Try
    End Sub
    ''' <summary>
    ''' Writes several log entries under the screen that matches the operation type. The first entry
    ''' holds only the record code. The remaining entries cover each tab in turn: ICMS, IPI and IPI
    ''' service under the ICMS / IPI heading; product and service PIS/COFINS under PIS / COFINS; and
    ''' the fiscal printer product and service types with their percentages under Outros Impostos.
    ''' </summary>
    Private Sub Gravar_Log()
        Dim _Log As String = ""

        _Log = "Alterou o registro " & _Tela_Pai.Controlador.Linha.Codigo

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros_Movimentacoes, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, Util.Log.Enum.Telas.Classes_Impostos_Saida, Util.Log.Enum.Telas.Classes_Impostos_Entrada), Util.Log.Enum.Acao_INTERMEDIARIO.Alterou_Registro, _Log)

        ' The string is not restarted here, so this second entry begins with the text already
        ' logged above and then appends the operation code and the four CFOP keys (product and
        ' service, for NF and CF).
        _Log &= " - Alterada a operação " & Controlador.Controlador_Operacoes.Linha.Codigo_Operacao & " com os seguintes CFOP:"

        _Log &= vbNewLine & "CFOP Prod NF: " & Controlador.Controlador_Operacoes.Detalhe_CFOP_Prod.Valor_Chave

        _Log &= vbNewLine & "CFOP Serv NF: " & Controlador.Controlador_Operacoes.Detalhe_CFOP_Serv.Valor_Chave

        _Log &= vbNewLine & "CFOP Prod CF: " & Controlador.Controlador_Operacoes.Detalhe_CFOP_Prod_Cupom.Valor_Chave

        _Log &= vbNewLine & "CFOP Serv CF: " & Controlador.Controlador_Operacoes.Detalhe_CFOP_Serv_Cupom.Valor_Chave

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros_Movimentacoes, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, Util.Log.Enum.Telas.Classes_Impostos_Saida, Util.Log.Enum.Telas.Classes_Impostos_Entrada), Util.Log.Enum.Acao_INTERMEDIARIO.Alterou_Registro, _Log)

        ' From here on, each entry starts a new string, so nothing carries over between tabs.
        _Log = "CST/CSOSN ICMS: " & Controlador.Controlador_Operacoes.Linha.ICMS_CST_CSOSN
        _Log &= vbNewLine & "Percentual: " & Controlador.Controlador_Operacoes.Linha.ICMS_Percentual_Norm

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros_Movimentacoes, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, Util.Log.Enum.Telas.Classes_Impostos_Saida, Util.Log.Enum.Telas.Classes_Impostos_Entrada), "Informações da aba ICMS / IPI", _Log)

        _Log = "CST IPI: " & Controlador.Controlador_Operacoes.Linha.IPI_CST
        _Log &= vbNewLine & "Percentual: " & Controlador.Controlador_Operacoes.Linha.IPI_Percentual

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros_Movimentacoes, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, Util.Log.Enum.Telas.Classes_Impostos_Saida, Util.Log.Enum.Telas.Classes_Impostos_Entrada), "Informações da aba ICMS / IPI", _Log)

        _Log = "CST IPI Serviço: " & Controlador.Controlador_Operacoes.Linha.IPI_CST_Servico
        _Log &= vbNewLine & "Percentual: " & Controlador.Controlador_Operacoes.Linha.IPI_Percentual_Servico

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros_Movimentacoes, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, Util.Log.Enum.Telas.Classes_Impostos_Saida, Util.Log.Enum.Telas.Classes_Impostos_Entrada), "Informações da aba ICMS / IPI", _Log)

        '----------------------------------------------------------------------------------------------------------------------------------------------------------

        _Log = "CST PIS/COFINS: " & Controlador.Controlador_Operacoes.Linha.PIS_COFINS_CST
        _Log &= vbNewLine & "Percentual PIS: " & Controlador.Controlador_Operacoes.Linha.PIS_Percentual_Norm
        _Log &= vbNewLine & "Percentual COFINS: " & Controlador.Controlador_Operacoes.Linha.COFINS_Percentual_Norm

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros_Movimentacoes, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, Util.Log.Enum.Telas.Classes_Impostos_Saida, Util.Log.Enum.Telas.Classes_Impostos_Entrada), "Informações da aba PIS / COFINS", _Log)

        _Log = "CST PIS/COFINS Serviço: " & Controlador.Controlador_Operacoes.Linha.PIS_COFINS_CST_Servico
        _Log &= vbNewLine & "Percentual PIS: " & Controlador.Controlador_Operacoes.Linha.PIS_Percentual_Norm_Servico
        _Log &= vbNewLine & "Percentual COFINS: " & Controlador.Controlador_Operacoes.Linha.COFINS_Percentual_Norm_Servico

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros_Movimentacoes, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, Util.Log.Enum.Telas.Classes_Impostos_Saida, Util.Log.Enum.Telas.Classes_Impostos_Entrada), "Informações da aba PIS / COFINS", _Log)

        '-------------------------------------------------------------------------------------------------------------------------------------------------------------

        _Log = "Impressora Fiscal - Tipo de Produto: " & Controlador.Controlador_Operacoes.Linha.Imp_Fiscal_Tipo_Produto
        _Log &= vbNewLine & "Percentual ICMS: " & Controlador.Controlador_Operacoes.Linha.Imp_Fiscal_Percentual_Produto

        _Log &= vbNewLine & "Impressora Fiscal - Tipo de Serviço: " & Controlador.Controlador_Operacoes.Linha.Imp_Fiscal_Tipo_Servico
        _Log &= vbNewLine & "Percentual ISS: " & Controlador.Controlador_Operacoes.Linha.Imp_Fiscal_Percentual_Servico

        Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Cadastros_Movimentacoes, If(Controlador.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida, Util.Log.Enum.Telas.Classes_Impostos_Saida, Util.Log.Enum.Telas.Classes_Impostos_Entrada), "Outros Impostos", _Log)

    End Sub
    ''' <summary>
    ''' The save button is enabled exactly while the checker reports unsaved changes.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        Me.B_Salvar_Alteracoes.IsEnabled = e.Dirty
    End Sub

#End Region

#Region " Botoes "

    ''' <summary>
    ''' Steps back through the wizard's outer steps 0 to 4. Inside steps 1 to 3, the inner slider is
    ''' moved back first, and the outer step changes only from inner index 0. Example: on step 1 at
    ''' inner index 2, Previous moves to inner index 1; at inner index 0 it returns to step 0.
    ''' </summary>
    Private Sub B_Passo_Anterior_Click() Handles B_Passo_Anterior.Click
        Select Case Slider_Passos.SelectedIndex
            Case 1
                If _UC_Classes_Impostos_Imposto.Slider_Impostos.SelectedIndex > 0 Then
                    _UC_Classes_Impostos_Imposto.Slider_Impostos.SelectedIndex -= 1

                Else
                    Slider_Passos.SelectedIndex = 0

                End If

            Case 2
                If _UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.SelectedIndex > 0 Then
                    ' When the inner index is 1 and the PIS/COFINS service panel is disabled, the
                    ' method leaves for step 1 directly instead of moving to inner index 0.
                    If _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS_Servico.IsEnabled = False And _UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.SelectedIndex = 1 Then
                        Slider_Passos.SelectedIndex = 1
                        Exit Sub
                    End If
                    _UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.SelectedIndex -= 1

                Else
                    Slider_Passos.SelectedIndex = 1

                End If

            Case 3
                If _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.SelectedIndex > 0 Then
                    ' The same rule applies on step 3. With the fiscal printer panel disabled
                    ' (Configura disables it for non-output operations) and inner index 1,
                    ' Previous goes straight to step 2.
                    If _UC_Classes_Impostos_Outros_Impostos.Impostos_Impressora_Fiscal.IsEnabled = False And _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.SelectedIndex = 1 Then
                        Slider_Passos.SelectedIndex = 2
                        Exit Sub
                    End If

                    _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.SelectedIndex -= 1

                Else
                    Slider_Passos.SelectedIndex = 2

                End If

            ' On step 0 nothing happens; Slider_Passos_SelectionChanged disables this button
            ' there.
            Case 4
                Slider_Passos.SelectedIndex = 3

        End Select
    End Sub
    ''' <summary>
    ''' Mirror of B_Passo_Anterior_Click. The inner slider advances until its last index (2 on step
    ''' 1, 1 on steps 2 and 3), and only then does the outer step advance. Example: on step 3 at
    ''' inner index 1, Next goes to step 4. Step 4 has no case, and the button is disabled there.
    ''' </summary>
    Private Sub B_Proximo_Passo_Click() Handles B_Proximo_Passo.Click
        Select Case Slider_Passos.SelectedIndex
            Case 0
                Slider_Passos.SelectedIndex = 1

            Case 1
                If _UC_Classes_Impostos_Imposto.Slider_Impostos.SelectedIndex < 2 Then
                    _UC_Classes_Impostos_Imposto.Slider_Impostos.SelectedIndex += 1

                Else
                    Slider_Passos.SelectedIndex = 2

                End If

            Case 2
                If _UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.SelectedIndex < 1 Then
                    _UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.SelectedIndex += 1

                Else
                    Slider_Passos.SelectedIndex = 3

                End If

            Case 3

                If _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.SelectedIndex < 1 Then
                    _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.SelectedIndex += 1

                Else
                    Slider_Passos.SelectedIndex = 4

                End If

        End Select
    End Sub
    ''' <summary>
    ''' Maps a tab, plus the current index of its inner slider for the tax tabs, to the part of the
    ''' line to validate. Any other tab, or an inner index outside the listed cases, falls through
    ''' to Tudo, the full validation. Example: Aba_PIS_COFINS with inner index 1 gives
    ''' Imposto_PIS_COFINS_Servico.
    ''' </summary>
    Private Function Retorna_Tipo_Validacao(ByVal Aba As JaltaRioSliderItem) As Classe_Classe_Imposto_Operacao.Parte_Validacao
        If Aba.Equals(Aba_Geral) Then
            Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Geral
        ElseIf Aba.Equals(Aba_ICMS_IPI) Then
            Select Case Me.UC_Classes_Impostos_Imposto.Slider_Impostos.SelectedIndex
                Case 0
                    Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_ICMS
                Case 1
                    Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_IPI
                Case 2
                    Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_ISS
            End Select
        ElseIf Aba.Equals(Aba_PIS_COFINS) Then
            Select Case Me.UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.SelectedIndex
                Case 0
                    Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_PIS_COFINS
                Case 1
                    Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_PIS_COFINS_Servico
            End Select
        ElseIf Aba.Equals(Aba_Outros_Impostos) Then
            Select Case Me.UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.SelectedIndex
                Case 0
                    Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Outro_Imposto_Impressora_Fiscal
                Case 1
                    Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Outro_Imposto_ISS
            End Select
        End If

        Return Classe_Classe_Imposto_Operacao.Parte_Validacao.Tudo
    End Function

    ''' <summary>
    ''' Runs on every outer step change. It sets the navigation buttons and points each step at its
    ''' first inner panel.
    ''' </summary>
    Private Sub Slider_Passos_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Slider_Passos.SelectionChanged


        ' SelectionChanged can fire with no selected item; nothing is adjusted then.
        If Slider_Passos.SelectedItem Is Nothing Then Exit Sub

        Select Case Slider_Passos.SelectedIndex
            Case 0
                B_Passo_Anterior.IsEnabled = False
                B_Proximo_Passo.IsEnabled = True
                _UC_Classes_Impostos_Operacao.Operacao.Focus()


            Case 1
                B_Passo_Anterior.IsEnabled = True
                B_Proximo_Passo.IsEnabled = True
                '//SET PRODUTO E SERVICO VISIVEL/INVISIVEL
                Dim _Produto As Boolean = Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Prod_NF = 0 Or Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Prod_CF = 0
                Dim _Servico As Boolean = Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Serv_NF = 0 Or Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Serv_CF = 0

                _UC_Classes_Impostos_Imposto.Mostra_Esconde_Abas_Produtos(_Produto, _Servico)
                _UC_Classes_Impostos_Outros_Impostos.Mostra_Esconde_Abas_Produtos(_Produto)
                _UC_Classes_Impostos_Outros_Impostos.Mostra_Esconde_Abas_Servico(_Servico)
                _UC_Classes_Impostos_PIS_COFINS.Mostra_Esconde_Abas_Produtos_Servicos(_Produto, _Servico)

                ' Opens step 1 on its ICMS panel, passing Combo_Carga_Media as the target control
                ' for the selection.
                _UC_Classes_Impostos_Imposto.Slider_Impostos.Seleciona_UserControl(Of UC_Classes_Impostos_Imposto_ICMS)(_UC_Classes_Impostos_Imposto.UC_Imposto_ICMS, _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Combo_Carga_Media)

            Case 2
                B_Passo_Anterior.IsEnabled = True
                B_Proximo_Passo.IsEnabled = True
                '//SET PRODUTO E SERVICO VISIVEL/INVISIVEL
                Dim _Produto As Boolean = Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Prod_NF = 0 Or Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Prod_CF = 0
                Dim _Servico As Boolean = Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Serv_NF = 0 Or Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Serv_CF = 0

                _UC_Classes_Impostos_Imposto.Mostra_Esconde_Abas_Produtos(_Produto, _Servico)
                _UC_Classes_Impostos_Outros_Impostos.Mostra_Esconde_Abas_Produtos(_Produto)
                _UC_Classes_Impostos_Outros_Impostos.Mostra_Esconde_Abas_Servico(_Servico)
                _UC_Classes_Impostos_PIS_COFINS.Mostra_Esconde_Abas_Produtos_Servicos(_Produto, _Servico)

                ' Opens step 2 on the product PIS/COFINS panel, with its PIS CST combo as the
                ' target control.
                _UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.Seleciona_UserControl(Of UC_Classes_Impostos_Imposto_PIS_COFINS)(_UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS, _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS.ComboBox_CST_PIS)

            Case 3
                B_Passo_Anterior.IsEnabled = True
                B_Proximo_Passo.IsEnabled = True
                '//SET PRODUTO E SERVICO VISIVEL/INVISIVEL
                Dim _Produto As Boolean = Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Prod_NF = 0 Or Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Prod_CF = 0
                Dim _Servico As Boolean = Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Serv_NF = 0 Or Not Controlador.Controlador_Operacoes.Linha.Ordem_CFOP_Serv_CF = 0

                _UC_Classes_Impostos_Imposto.Mostra_Esconde_Abas_Produtos(_Produto, _Servico)
                _UC_Classes_Impostos_Outros_Impostos.Mostra_Esconde_Abas_Produtos(_Produto)
                _UC_Classes_Impostos_Outros_Impostos.Mostra_Esconde_Abas_Servico(_Servico)
                _UC_Classes_Impostos_PIS_COFINS.Mostra_Esconde_Abas_Produtos_Servicos(_Produto, _Servico)

                ' Opens step 3 on the fiscal printer panel, with its product type combo as the
                ' target control.
                _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.Seleciona_UserControl(Of UC_Classes_Impostos_Imposto_Imp_Fiscal)(_UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_Impressora_Fiscal, _UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_Impressora_Fiscal.ComboBox_Tipo_Produto)

            ' On the last step, Next is disabled and the slider's focus target is the back button.
            Case 4
                B_Passo_Anterior.IsEnabled = True
                B_Proximo_Passo.IsEnabled = False
                Slider_Passos.Objeto_Foco = B_Voltar_Imposto

        End Select

    End Sub

    ''' <summary>
    ''' Leaves the screen. The dirty checker first asks for confirmation when there are unsaved
    ''' changes, and a refusal keeps the user on the screen.
    ''' </summary>
    Private Sub B_Voltar_Imposto_Click() Handles B_Voltar_Imposto.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Salvar_Alteracoes, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ' Disabling the screen blocks further input while Modulo_Animacoes hides it. The callback
        ' passed in moves focus to the parent's B_Adicionar_Operacao.
        Me.IsEnabled = False
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.B_Adicionar_Operacao.Focus(), False, Nothing)
    End Sub

    ''' <summary>
    ''' F2 saves and Escape leaves, each only when the matching button is enabled. Any other key is
    ''' marked unhandled again so it keeps bubbling.
    ''' </summary>
    Private Sub Tela_Classes_Impostos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Salvar_Alteracoes.IsEnabled Then B_Salvar_Alteracoes.Gravar(False)

            Case Key.Escape
                If Me.B_Voltar_Imposto.IsEnabled Then B_Voltar_Imposto_Click()

            Case Else
                e.Handled = False

        End Select


    End Sub

    ''' <summary>
    ''' Handled in the tunnelling Preview phase, so PageUp and PageDown reach the wizard before
    ''' focused child controls can consume them.
    ''' </summary>
    Private Sub Tela_Configurar_Classes_Impostos_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.PageUp
                If B_Passo_Anterior.IsEnabled Then B_Passo_Anterior_Click()

            Case Key.PageDown
                If Me.B_Proximo_Passo.IsEnabled Then B_Proximo_Passo_Click()

            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region

#Region " Sub / Funcoes "

    ''' <summary>
    ''' Declared Async Sub, so callers cannot await it. It loads a record through Controlador.Acha1
    ''' on a thread-pool thread while the wait overlay covers the screen.
    ''' </summary>
    Public Async Sub Editar(ByVal Valor_Localizar As Integer, Optional ByVal Volta_Primeira_Aba As Boolean = True, Optional ByVal Procura_Codigo As Integer = 0, Optional ByVal Usar_Ordem As Boolean = False)
        _Espera_Cinza.Mostrar()

        Await Task.Run(Sub()
                           ' Acha1 runs off the UI thread, so the not-found dialog is sent back
                           ' through Dispatcher.BeginInvoke. It is shown only when Procura_Codigo
                           ' is 0.
                           If Not Controlador.Acha1(Valor_Localizar, Usar_Ordem) Then
                               Dispatcher.BeginInvoke(Sub()
                                                          If Procura_Codigo = 0 Then Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Voltar_Imposto, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                                                      End Sub)
                           End If
                       End Sub)

        ' After the Await, the method resumes on the UI thread, where focus and the step menu are
        ' adjusted before the overlay is hidden.
        Setar_Foco(Procura_Codigo)
        Ajusta_Menu_Slider()

        _Espera_Cinza.Ocultar()
    End Sub

    ''' <summary>
    ''' Validates the requested part of the line through the controller and returns True when no
    ''' exception is raised. Each known validation exception shows a dialog; once the dialog closes,
    ''' the step and inner panel holding the faulty field are reopened and that field is focused.
    ''' _Slider starts as B_Passo_Anterior, so that button gets focus when no field is matched.
    ''' </summary>
    Private Function Validar(ByVal Tipo_Validacao As Classe_Classe_Imposto_Operacao.Parte_Validacao) As Boolean
        ' While a validation dialog is still open, _Validando stays True and any new call fails at
        ' once.
        If _Validando Then Return False
        _Validando = True

        Dim Dialogo As Dialogo
        Dim _Slider As Control = Me.B_Passo_Anterior
        Dim _Texto_Titulo As String = "Atenção"

        Try
            Controlador.Controlador_Operacoes.Valida_Linha(Tipo_Validacao)

            _Validando = False
            Return True

        Catch Ex As Valor_Ja_Usado_No_Registro
            Dim _Aba As UserControl = _UC_Classes_Impostos_Operacao

            ' Opacity is set to 0 and the grid made visible before Exibir, so the fade starts from
            ' fully transparent.
            _UC_Classes_Impostos_Operacao.Grid_Erro_UF.Opacity = 0
            _UC_Classes_Impostos_Operacao.Grid_Erro_UF.Visibility = Visibility.Visible

            _UC_Classes_Impostos_Operacao.Grid_Erro_UF.Exibir(100, 0, Nothing, True)

            Dim _Estados_Anterior As String = ""
            Dim _Linha As View_Classe_Imposto_Operacao = Ex.Objeto_Anterior
            ' Ex.Valor holds states separated by ';'. Only those contained in the earlier line's
            ' Estados are kept, they are joined with ", ", and the leading separator is cut.
            ' Example: Valor "SP;RJ;MG" against an earlier line holding SP and MG gives ", SP,
            ' MG", then "SP, MG".
            Dim _Estados_Repetido As IEnumerable(Of String) = (Ex.Valor.ToString.Split(";"c).Where(Function(Estado) _Linha.Estados.Contains(Estado)))
            For Each item In _Estados_Repetido
                _Estados_Anterior &= ", " & item
            Next
            _Estados_Anterior = Right(_Estados_Anterior, _Estados_Anterior.Length - 2)

            Dim _Operacao_String As String = _Linha.Codigo_Operacao
            _UC_Classes_Impostos_Operacao.Grid_Erro_UF.ToolTip = "A operação: '" & _Operacao_String & "', já possui o(s) estado(s): '" & _Estados_Anterior & "' cadastrado(s)."

            Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, _Texto_Titulo, Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            Dialogo.Name = "Dialogo_Tela_Classes_Impostos_Erro_Nao_Gravado_Valor_Ja_Utilizado"

            ' _Validando is reset only when the dialog closes, after the operation step is
            ' selected again and focus is restored.
            AddHandler Dialogo.Dialogo_Concluido, Sub(a1, a2)
                                                      Dim Restaura_Selecao = Sub()
                                                                                 If _Aba IsNot Nothing Then Slider_Passos.Seleciona_UserControl(_Aba, Nothing)

                                                                                 If _Slider IsNot Nothing Then
                                                                                     _Slider.Focus()
                                                                                 End If

                                                                                 _Validando = False

                                                                             End Sub
                                                      Restaura_Selecao()
                                                  End Sub

        Catch Ex As Campo_Obrigatorio_Branco
            Dim _Mensagem As String = Ex.Message
            Dim Passo_Selecionar As UserControl = Nothing
            Dim ICMS_Selecionar As UserControl = Nothing
            Dim Outros_Selecionar As UserControl = Nothing
            Dim PIS_COFINS_Selecionar As UserControl = Nothing

            Select Case Ex.Nome_Campo
                Case "Operação"
                    Passo_Selecionar = _UC_Classes_Impostos_Operacao
                    _Slider = _UC_Classes_Impostos_Operacao.Operacao
                    _UC_Classes_Impostos_Operacao.Operacao.Mensagem_Erro = Ex.Message
                ' The first empty box among the product and service CFOPs is highlighted. If both
                ' have text, focus stays on B_Passo_Anterior.
                Case "Nome CFOP"
                    Passo_Selecionar = _UC_Classes_Impostos_Operacao
                    If _UC_Classes_Impostos_Operacao.CFOP_Prod.Text = "" Then
                        _Slider = _UC_Classes_Impostos_Operacao.CFOP_Prod
                        _UC_Classes_Impostos_Operacao.CFOP_Prod.Mensagem_Erro = Ex.Message
                    ElseIf _UC_Classes_Impostos_Operacao.CFOP_Serv.Text = "" Then
                        _Slider = _UC_Classes_Impostos_Operacao.CFOP_Serv
                        _UC_Classes_Impostos_Operacao.CFOP_Serv.Mensagem_Erro = Ex.Message
                    End If
                Case "Percentual de MVA Normal"
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS
                    _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Valor_Base_Normal_MVA
                    _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Valor_Base_Normal_MVA.Mensagem_Erro = Ex.Message
                Case "Percentual de MVA Subst."
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS
                    _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Valor_Base_Substituicao_MVA
                    _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Valor_Base_Substituicao_MVA.Mensagem_Erro = Ex.Message
                ' No single input control holds the states, so the UF grid shows the message as a
                ' tooltip and focus goes to UF_Todos.
                Case "Estados"
                    Passo_Selecionar = _UC_Classes_Impostos_Operacao
                    _UC_Classes_Impostos_Operacao.Grid_Erro_UF.ToolTip = Ex.Message
                    _UC_Classes_Impostos_Operacao.Grid_Erro_UF.Opacity = 0
                    _UC_Classes_Impostos_Operacao.Grid_Erro_UF.Exibir(100, 0, Nothing, True)
                    _Slider = _UC_Classes_Impostos_Operacao.UF_Todos
                Case "Tabela Dif. Base"
                    Passo_Selecionar = _UC_Classes_Impostos_PIS_COFINS
                    PIS_COFINS_Selecionar = _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS
                    _Slider = _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS.JaltaRioComboBox_Tabela_Preco
                    _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS.JaltaRioComboBox_Tabela_Preco.Mensagem_Erro = Ex.Message
                Case "Tabela Dif. Base Serviço"
                    Passo_Selecionar = _UC_Classes_Impostos_PIS_COFINS
                    PIS_COFINS_Selecionar = _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS_Servico
                    _Slider = _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS_Servico.JaltaRioComboBox_Tabela_Preco
                    _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS_Servico.JaltaRioComboBox_Tabela_Preco.Mensagem_Erro = Ex.Message
                Case "Motivo Desoneração"
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS
                    _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.ComboBox_Motivo_Desoneracao
                    _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.ComboBox_Motivo_Desoneracao.Mensagem_Erro = Ex.Message
                Case "Percentual de Desoneração"
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS
                    _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Percentual_Desoneracao
                    _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Percentual_Desoneracao.Mensagem_Erro = Ex.Message
                ' Only the focus target is set here; no Mensagem_Erro is assigned for this field.
                Case "Base de Cálculo Reduzida"
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS
                    _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Base_Normal_Reduzida
                Case "Tabela de Preço Pauta Normal"
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS
                    _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.IdealSoftComboBox_Tabela_Preco_Normal_Pauta
                    _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.IdealSoftComboBox_Tabela_Preco_Normal_Pauta.Mensagem_Erro = Ex.Message
                Case "Tabela de Preço Pauta Subst"
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS
                    _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.IdealSoftComboBox_Tabela_Preco_Subst_Pauta
                    _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.IdealSoftComboBox_Tabela_Preco_Subst_Pauta.Mensagem_Erro = Ex.Message
                Case "PIS COFINS CST"
                    Passo_Selecionar = _UC_Classes_Impostos_PIS_COFINS
                    PIS_COFINS_Selecionar = _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS
                    _Slider = _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS.ComboBox_CST_PIS
                    _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS.ComboBox_CST_PIS.Mensagem_Erro = Ex.Message
                Case "PIS COFINS CST Servico"
                    Passo_Selecionar = _UC_Classes_Impostos_PIS_COFINS
                    PIS_COFINS_Selecionar = _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS_Servico
                    _Slider = _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS_Servico.ComboBox_CST_PIS
                    _UC_Classes_Impostos_PIS_COFINS.UC_Impostos_Outros_PIS_COFINS_Servico.ComboBox_CST_PIS.Mensagem_Erro = Ex.Message
                ' The message names both codes and is trimmed to the one whose grid is visible.
                ' Example: text containing "CST|CSOSN" reads "CST" when the CST grid is shown and
                ' "CSOSN" when the CSOSN grid is shown.
                Case "CST|CSOSN"
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS
                    If _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Grid_CST.Visibility = Visibility.Visible Then
                        _Mensagem = _Mensagem.Replace("|CSOSN", "")
                        _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.ComboBox_CST_ICMS
                        _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.ComboBox_CST_ICMS.Mensagem_Erro = _Mensagem
                    ElseIf _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.Grid_CSOSN.Visibility = Visibility.Visible Then
                        _Mensagem = _Mensagem.Replace("CST|", "")
                        _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.ComboBox_CSOSN
                        _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.ComboBox_CSOSN.Mensagem_Erro = _Mensagem
                    End If
                Case "Indicador de Exigibilidade"
                    Passo_Selecionar = _UC_Classes_Impostos_Outros_Impostos
                    Outros_Selecionar = _UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_ISS
                    _Slider = _UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_ISS.Ind_Exigibilidade
                    _UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_ISS.Ind_Exigibilidade.Mensagem_Erro = Ex.Message
                Case "Indicador de Incentivo Fiscal"
                    Passo_Selecionar = _UC_Classes_Impostos_Outros_Impostos
                    Outros_Selecionar = _UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_ISS
                    _Slider = _UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_ISS.Ind_Incentivo_Fiscal
                    _UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_ISS.Ind_Incentivo_Fiscal.Mensagem_Erro = Ex.Message

                ' A field name not listed here raises NotImplementedException with the original
                ' message, and no dialog is built for it.
                Case Else
                    Throw New NotImplementedException(Ex.Message)

            End Select

            ' The dialog shows _Mensagem rather than Ex.Message, so the CST|CSOSN case displays
            ' the trimmed text.
            Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, _Texto_Titulo, _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            Dialogo.Name = "Dialogo_Tela_Classes_Impostos_Erro_Nao_Gravado_Campo_Obrigatorio_Branco"

            ' Restoration order matters: the outer step is selected first, then the inner panel
            ' inside it, then focus. At most one of the inner selectors is set for any given
            ' field.
            AddHandler Dialogo.Dialogo_Concluido, Sub(a1, a2)
                                                      Dim Restaura_Selecao = Sub()
                                                                                 If Passo_Selecionar IsNot Nothing Then Slider_Passos.Seleciona_UserControl(Passo_Selecionar, _Slider)

                                                                                 If ICMS_Selecionar IsNot Nothing Then _UC_Classes_Impostos_Imposto.Slider_Impostos.Seleciona_UserControl(ICMS_Selecionar, _Slider)
                                                                                 If PIS_COFINS_Selecionar IsNot Nothing Then _UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.Seleciona_UserControl(PIS_COFINS_Selecionar, _Slider)
                                                                                 If Outros_Selecionar IsNot Nothing Then _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.Seleciona_UserControl(Outros_Selecionar, _Slider)

                                                                                 _Slider.Focus()
                                                                                 _Validando = False

                                                                             End Sub
                                                      Restaura_Selecao()
                                                  End Sub
        Catch Ex As Campo_Incorreto
            Dim _Mensagem As String = Ex.Message
            Dim Passo_Selecionar As UserControl = Nothing
            Dim ICMS_Selecionar As UserControl = Nothing
            Dim Outros_Selecionar As UserControl = Nothing
            Dim PIS_COFINS_Selecionar As UserControl = Nothing

            Select Case Ex.Nome_Campo
                Case "Motivo Desoneração"
                    Passo_Selecionar = _UC_Classes_Impostos_Imposto
                    ICMS_Selecionar = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS

                    _Slider = _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.ComboBox_Motivo_Desoneracao
                    _UC_Classes_Impostos_Imposto.UC_Imposto_ICMS.ComboBox_Motivo_Desoneracao.Mensagem_Erro = Ex.Message

                Case "CFOP Produto"
                    Passo_Selecionar = _UC_Classes_Impostos_Operacao
                    _Slider = _UC_Classes_Impostos_Operacao.CFOP_Prod
                    _UC_Classes_Impostos_Operacao.CFOP_Prod.Mensagem_Erro = Ex.Message
                Case "CFOP Serviço"
                    Passo_Selecionar = _UC_Classes_Impostos_Operacao
                    _Slider = _UC_Classes_Impostos_Operacao.CFOP_Serv
                    _UC_Classes_Impostos_Operacao.CFOP_Serv.Mensagem_Erro = Ex.Message
                Case "CFOP Produto Cupom"
                    Passo_Selecionar = _UC_Classes_Impostos_Operacao
                    _Slider = _UC_Classes_Impostos_Operacao.CFOP_Prod_Cupom
                    _UC_Classes_Impostos_Operacao.CFOP_Prod_Cupom.Mensagem_Erro = Ex.Message
                Case "CFOP Serviço Cupom"
                    Passo_Selecionar = _UC_Classes_Impostos_Operacao
                    _Slider = _UC_Classes_Impostos_Operacao.CFOP_Serv_Cupom
                    _UC_Classes_Impostos_Operacao.CFOP_Serv_Cupom.Mensagem_Erro = Ex.Message

            End Select

            Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, _Texto_Titulo, _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            Dialogo.Name = "Dialogo_Tela_Classes_Impostos_Erro_Nao_Gravado_Campo_Obrigatorio_Branco"

            AddHandler Dialogo.Dialogo_Concluido, Sub(a1, a2)
                                                      Dim Restaura_Selecao = Sub()
                                                                                 If Passo_Selecionar IsNot Nothing Then Slider_Passos.Seleciona_UserControl(Passo_Selecionar, _Slider)

                                                                                 If ICMS_Selecionar IsNot Nothing Then _UC_Classes_Impostos_Imposto.Slider_Impostos.Seleciona_UserControl(ICMS_Selecionar, _Slider)
                                                                                 If PIS_COFINS_Selecionar IsNot Nothing Then _UC_Classes_Impostos_PIS_COFINS.Slider_Impostos.Seleciona_UserControl(PIS_COFINS_Selecionar, _Slider)
                                                                                 If Outros_Selecionar IsNot Nothing Then _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.Seleciona_UserControl(Outros_Selecionar, _Slider)

                                                                                 _Slider.Focus()
                                                                                 _Validando = False
                                                                             End Sub
                                                      Restaura_Selecao()
                                                  End Sub
        Catch ex As Exception
            Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, _Texto_Titulo, ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, _Slider, False, "", True, False)
            Dialogo.Name = "Dialogo_Tela_Classes_Impostos_Erro_Nao_Gravado_Geral"
            AddHandler Dialogo.Dialogo_Concluido, Sub(a1, a2) _Validando = False

        End Try

        ' Reached by every caught exception path. The dialogs above clear _Validando later, when
        ' they close.
        Return False

    End Function

    ''' <summary>
    ''' For a line never stored (Ordem = 0), the step items are enabled through the generic overload
    ''' typed with TaxClassTaxesScreen; a stored line uses the non-generic overload.
    ''' </summary>
    Public Sub Ajusta_Menu_Slider()
        If Controlador.Controlador_Operacoes.Linha.Ordem = 0 Then
            Slider_Passos.Habilita_Desabilita_Items(Of TaxClassTaxesScreen)(True, Nothing)
        Else
            Slider_Passos.Habilita_Desabilita_Items(True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Moves focus to a starting control for the current outer step; steps 1 and 4 are left
    ''' unchanged. On step 2, the ICMS/IPI screen's inner slider is reset to index 0 and its IPI CST
    ''' combo is focused. On step 3, the other-taxes inner slider is reset and the fiscal printer
    ''' product type combo is focused.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Integer = 0, Optional ByVal Ignorar_Foco As Boolean = False)
        If Ignorar_Foco Then Exit Sub

        If Slider_Passos.SelectedIndex = 0 Then
            _UC_Classes_Impostos_Operacao.Operacao_Nome.Focus()
        ElseIf Slider_Passos.SelectedIndex = 2 Then
            _UC_Classes_Impostos_Imposto.Slider_Impostos.SelectedIndex = 0
            _UC_Classes_Impostos_Imposto.UC_Imposto_IPI.ComboBox_CST_IPI.Focus()
        ElseIf Slider_Passos.SelectedIndex = 3 Then
            _UC_Classes_Impostos_Outros_Impostos.Slider_Impostos.SelectedIndex = 0
            _UC_Classes_Impostos_Outros_Impostos.UC_Impostos_Outros_Impressora_Fiscal.ComboBox_Tipo_Produto.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Plays one of two storyboards from the screen's resources: Desce_Simples_Nac when the flag is
    ''' True, Sobe_Simples_Nac otherwise. Configura calls it first with the branch flag, and
    ''' Configura_ICMS_CSOSN calls it again with the value derived from the line.
    ''' </summary>
    Private Sub Desce_Aba_Simples_Nacional(ByVal Desce_Aba As Boolean)
        Dim Animacao As Storyboard = Nothing

        If Desce_Aba Then
            Animacao = Me.FindResource("Desce_Simples_Nac")
        Else
            Animacao = Me.FindResource("Sobe_Simples_Nac")
        End If

        If Not Animacao Is Nothing Then Animacao.Begin()
    End Sub

#End Region

End Class
