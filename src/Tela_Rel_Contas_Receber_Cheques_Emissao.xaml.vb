' Collects the filters for a report on receivable cheques and prints it. Lookup buttons open
' search panels for branch, cash register, client and salesperson inside Tela_Raiz, and the panels
' resize this control and, in some hosts, the owner window. Each choice is written into a detail
' object on the shared controller, which is also the DataContext the fields bind to. Printing
' calls Pesquisar_Cheques, turns validation exceptions into a dialog on the offending field, and
' leaves the report to be opened when the controller raises Pesquisa_Concluida. The cash register
' lookup needs a branch first, because it filters registers by the branch's Ordem.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Contas_Receber_Cheques_Emissao
    ''' <summary>
    ''' Every handler reads and writes this single controller instance, and the XAML bindings reach
    ''' it through DataContext, so replacing it would break both.
    ''' </summary>
    Public WithEvents _Controlador As New Classe_Cheques_Relatorio


#Region "Eventos Customizados"

    ''' <summary>
    ''' Fechou_Janela and Selecionou_Entidade below are attached through these WithEvents fields, so
    ''' they fire only for the instance currently stored in each field.
    ''' </summary>
    Dim WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
    Dim WithEvents _Busca_Basico_Caixas As Tela_Busca_Basicos(Of Caixas, Caixas)
    ''' <summary>
    ''' A new instance is assigned on each lookup click; because the field is WithEvents, VB moves
    ''' the Handles-bound handlers from the old instance to the new one on assignment.
    ''' </summary>
    Dim WithEvents _Pesquisa_Clientes As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Dim WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

    ''' <summary>
    ''' Duration argument for the branch, register and salesperson animations; the client search
    ''' uses its own local value of 100 instead.
    ''' </summary>
    Private Tempo As Decimal = 1000
    Dim Tela_Espera As New Espera_Circular

    Public Sub New()
        InitializeComponent()
        ' Assigned after InitializeComponent so bindings declared in the XAML resolve against the
        ' controller from the start.
        DataContext = _Controlador
    End Sub

    Private Sub Tela_Rel_Contas_Receber_Cheques_Emissao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method lives per instance, so focus goes to the grouping
        ' combo only on the first Loaded, even if the control is unloaded and loaded again.
        Static _focusApplied As Boolean = False
        If _focusApplied Then Exit Sub
        _focusApplied = True
        Combo_Agrupamento.Focus()
    End Sub
    ''' <summary>
    ''' Also called directly by Ctrl+P in the KeyDown handler, which checks IsEnabled first.
    ''' Disabling the button blocks a second request. Each Catch enables it again; on success it
    ''' stays disabled until Controlador_Pesquisa_Concluida runs.
    ''' </summary>
    Private Sub btn_Imprimir_Click() Handles btn_Imprimir.Click
        btn_Imprimir.IsEnabled = False
        Dim E_Obj As Object = Nothing
        Try
            ' Validation failures come back as the typed exceptions caught below, each carrying
            ' the name of the field that failed.
            _Controlador.Pesquisar_Cheques()
            ' Runs only when Pesquisar_Cheques returns without throwing, so failed attempts are
            ' never logged as prints.
            Dim Mensagem As String = "Imprimiu relatório - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(_Controlador.Agrupamento)
            Log.Escrever([Enum].Modulo.Financeiro, [Enum].Telas.Relatorio_de_Cheques, [Enum].Acao_INTERMEDIARIO.Imprimir, Mensagem)
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Maps the field name in the exception to the control that shows the message. E_Obj is
            ' typed Object, so the Mensagem_Erro assignment below is resolved late, at run time.
            Select Case ex.Nome_Campo
                Case "Data Inicial" : E_Obj = Data_Inicial
                Case "Data Final" : E_Obj = Data_Final
                Case "Filial" : E_Obj = Filial_Codigo
            End Select
            E_Obj.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
                           Nothing, E_Obj, Nothing, "", TextAlignment.Center, False, True, False)
            btn_Imprimir.IsEnabled = True
        Catch ex As Validacao.Campo_Corporate
            ' Same mapping for the grouping and register fields; the matched control gets the
            ' error text and is passed to the dialog.
            Select Case ex.Nome_Campo
                Case "Agrupamento" : E_Obj = Combo_Agrupamento
                Case "Caixa" : E_Obj = Caixa_Codigo
            End Select
            E_Obj.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
                           Nothing, E_Obj, Nothing, "", TextAlignment.Center, False, True, False)
            btn_Imprimir.IsEnabled = True
        Catch ex As Validacao.Campo_Incorreto
            ' Only "Filial Acesso" is mapped here; for any other name E_Obj stays Nothing, and
            ' Nothing is what the dialog receives in that argument.
            Select Case ex.Nome_Campo
                Case "Filial Acesso" : E_Obj = Filial_Codigo : Filial_Codigo.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
                           Nothing, E_Obj, Nothing, "", TextAlignment.Center, False, True, False)
            btn_Imprimir.IsEnabled = True
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
                           Nothing, btn_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)
            btn_Imprimir.IsEnabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Handled is set first. When the search reports an exception, the dialog's callback moves
    ''' focus to the next element, the button is enabled again and no report opens.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
                           Nothing, Nothing, Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)),
                           "", TextAlignment.Center, False, True, False)
            btn_Imprimir.IsEnabled = True
            Exit Sub
        End If

        ' A fresh wait indicator is shown through Exibir_Tela. Its callback hands the report work
        ' to Task.Run, which only queues it back on the Dispatcher with BeginInvoke. Retorno_Foco
        ' is set before Abrir_Relatorio, and the print button is enabled again after it, all on
        ' the UI thread.
        Dim Espera As New Espera_Circular
        Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                    Async Sub()
                        Await Task.Run(Sub() Dispatcher.BeginInvoke(Sub()
                                                                        Relatorio.Retorno_Foco = btn_Imprimir
                                                                        _Controlador.Abrir_Relatorio()
                                                                        btn_Imprimir.IsEnabled = True
                                                                    End Sub))
                    End Sub, Nothing, True, Nothing)
    End Sub

#Region "Ajudas"

    ''' <summary>
    ''' The Static popup keeps one help window per instance. A new one is built only when none
    ''' exists or the existing one reports Fechada_Pelo_Programador, so other clicks do nothing. In
    ''' a single-line If, both statements after the colon belong to Then.
    ''' </summary>
    Private Sub B_Ajuda_Relatorio_Cheques_Vendedor_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles _
                              B_Ajuda_Relatorio_Cheques_Vendedor.MouseUp
        Static _ajudaRelatorioPopup As Ajuda_Cheques_Vendedor_Relatorio
        If (_ajudaRelatorioPopup Is Nothing) OrElse (_ajudaRelatorioPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada_Pelo_Programador) Then _
            _ajudaRelatorioPopup = New Ajuda_Cheques_Vendedor_Relatorio : _ajudaRelatorioPopup.Mostrar(Me, B_Ajuda_Relatorio_Cheques_Vendedor, Nothing)
    End Sub

    ''' <summary>
    ''' Same single-popup rule for the branch help button.
    ''' </summary>
    Private Sub B_Ajuda_Filial_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles _
       B_Ajuda_Filial.MouseUp
        Static _ajudaFilialPopup As Ajuda_Filial_Cheque_Vendedor
        If (_ajudaFilialPopup Is Nothing) OrElse (_ajudaFilialPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada_Pelo_Programador) Then _
            _ajudaFilialPopup = New Ajuda_Filial_Cheque_Vendedor : _ajudaFilialPopup.Mostrar(Me, B_Ajuda_Filial, Nothing)
    End Sub

#End Region

#Region "Filiais"

    ''' <summary>
    ''' Opens the branch search through Detalhe_Filial with padding (150, 50, 150, 50). It then
    ''' finds that panel among Tela_Raiz's children and sizes this control to fit it.
    ''' </summary>
    Private Sub Filial_Codigo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Codigo.Clicou_Lupa
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Caixa_Codigo, Nothing, Filial_Codigo.Text, Nothing, Nothing,
                                               Nothing, "", Nothing, Nothing, New Thickness(150, 50, 150, 50), Filial_Codigo, False, False,
                                               Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, False, True, True, "")
        ' Matches the exact generic type, so a subclass would not be found. FirstOrDefault gives
        ' Nothing when no such panel was added, and then no resize handlers are attached.
        Dim Filial_Busca_Basico As Tela_Busca_Basicos(Of Filiais, Filiais) = DirectCast(Tela_Raiz.Children.Cast(Of Object).Select(Function(telas) DirectCast(telas, UIElement)).Where(Function(telas) telas.GetType() Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))).Select(Function(telas) telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))
        If Filial_Busca_Basico IsNot Nothing Then
            Dim OwnerWindow As Window = Janela_Responsavel
            Dim Target As FrameworkElement = Me
            ' Height adds the top and bottom padding and width adds the left and right. With a
            ' Padding of (150, 50, 150, 50) this gives height 192 + 100 = 292 and width 508 + 300
            ' = 808.
            Dim TargetHeight As Decimal = 192 + (Filial_Busca_Basico.Padding.Top + Filial_Busca_Basico.Padding.Bottom)
            Dim TargetWidth As Decimal = 508 + (Filial_Busca_Basico.Padding.Right + Filial_Busca_Basico.Padding.Left)
            ' When the search panel leaves the tree, this control animates back to Tela_Raiz's
            ' minimum size, and the completion callbacks fix the final values.
            AddHandler Filial_Busca_Basico.Unloaded, Sub()
                                                         Animar_Altura(Target, Target.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub() Target.Height = Tela_Raiz.MinHeight, True)
                                                         Animar_Largura(Target, Target.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub() Target.Width = Tela_Raiz.MinWidth, True)
                                                     End Sub
            ' When the panel loads, this control grows to the computed size. The completion
            ' callbacks set Height and Width directly, so the final size holds after the animation
            ' ends.
            AddHandler Filial_Busca_Basico.Loaded, Sub()
                                                       Animar_Altura(Target, Target.ActualHeight, Convert.ToInt32(TargetHeight), Nothing, 100, 0,
                                                                     Sub()
                                                                         Target.Height = Convert.ToDouble(TargetHeight)
                                                                         ' The owner window is resized only when it is a
                                                                         ' JaltaRioJanela_Host. Any other host keeps its size
                                                                         ' while this screen animates.
                                                                         If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = Convert.ToDouble(TargetWidth)
                                                                     End Sub, False)
                                                       Animar_Largura(Target, Target.ActualWidth, Convert.ToInt32(TargetWidth), Nothing, 100, 0,
                                                                      Sub()
                                                                          Target.Width = Convert.ToDouble(TargetWidth)
                                                                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = Convert.ToDouble(TargetHeight)
                                                                      End Sub, False)
                                                   End Sub
        End If
    End Sub

    ''' <summary>
    ''' The register search is filtered by branch, so a branch must be chosen first. An empty branch
    ''' code sets the key to 0; non-numeric text makes CInt throw an InvalidCastException.
    ''' </summary>
    Private Sub Caixa_Codigo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Caixa_Codigo.Clicou_Lupa
        If Not String.IsNullOrEmpty(Filial_Codigo.Text) Then _Controlador.Detalhe_Filial.Valor_Chave = CInt(Filial_Codigo.Text) Else _Controlador.Detalhe_Filial.Valor_Chave = 0

        ' A Valor_Salvar of 0 means no branch is selected. The field is flagged, the dialog's
        ' callback returns focus to it, and no search opens.
        If _Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
            Filial_Codigo.Mensagem_Erro = "O campo 'Filial' deve ser preenchido."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Filial' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio,
                           Nothing, Nothing, Sub() Filial_Codigo.Focus(), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Copied into a local so the filter lambda holds a fixed value. For example, with a branch
        ' Ordem of 3, only registers with Ordem_Filial = 3 and a positive Ordem and Codigo are
        ' listed.
        Dim FilialOrdem As Integer = CInt(_Controlador.Detalhe_Filial.Valor_Salvar)
        _Controlador.Detalhe_Caixa.Selecionar(Tela_Raiz, Tela_Em_Si, "Caixas - Busca", Cliente_Codigo, Nothing, Caixa_Codigo.Text, Nothing,
                                              Function(F As Caixas) F.Ordem_Filial = FilialOrdem AndAlso F.Ordem > 0 AndAlso F.Codigo > 0,
                                              Nothing, "", Nothing, Nothing, New Thickness(150, 50, 150, 50), Caixa_Codigo, False, False,
                                              Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
        ' Same exact-type lookup as for branches. With the same padding, the target size works out
        ' to 292 high and 808 wide.
        Dim Caixa_Busca_Basico As Tela_Busca_Basicos(Of Caixas, Caixas) = DirectCast(Tela_Raiz.Children.Cast(Of Object).Select(Function(telas) DirectCast(telas, UIElement)).Where(Function(telas) telas.GetType() Is GetType(Tela_Busca_Basicos(Of Caixas, Caixas))).Select(Function(telas) telas).FirstOrDefault, Tela_Busca_Basicos(Of Caixas, Caixas))
        If Caixa_Busca_Basico IsNot Nothing Then
            Dim OwnerWindow As Window = Janela_Responsavel
            Dim Target As FrameworkElement = Me
            Dim TargetHeight As Decimal = 192 + (Caixa_Busca_Basico.Padding.Top + Caixa_Busca_Basico.Padding.Bottom)
            Dim TargetWidth As Decimal = 508 + (Caixa_Busca_Basico.Padding.Right + Caixa_Busca_Basico.Padding.Left)
            AddHandler Caixa_Busca_Basico.Unloaded, Sub()
                                                        Animar_Altura(Target, Target.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub() Target.Height = Tela_Raiz.MinHeight, True)
                                                        Animar_Largura(Target, Target.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub() Target.Width = Tela_Raiz.MinWidth, True)
                                                    End Sub
            AddHandler Caixa_Busca_Basico.Loaded, Sub()
                                                      Animar_Altura(Target, Target.ActualHeight, Convert.ToInt32(TargetHeight), Nothing, 100, 0,
                                                                    Sub()
                                                                        Target.Height = Convert.ToDouble(TargetHeight)
                                                                        If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = Convert.ToDouble(TargetWidth)
                                                                    End Sub, False)
                                                      Animar_Largura(Target, Target.ActualWidth, Convert.ToInt32(TargetWidth), Nothing, 100, 0,
                                                                     Sub()
                                                                         Target.Width = Convert.ToDouble(TargetWidth)
                                                                         If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = Convert.ToDouble(TargetHeight)
                                                                     End Sub, False)
                                                  End Sub
        End If
    End Sub

    ''' <summary>
    ''' When the branch panel closes, its minimum becomes 310 by 480 and this control animates to
    ''' that size over Tempo. When the width animation completes, the panel's Opacity is set to 0
    ''' and then faded in with Extensoes_Opacidade.Exibir.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Fechou_Janela() Handles _Busca_Basico_Filiais.Fechou_Janela
        _Busca_Basico_Filiais.MinHeight = 310
        _Busca_Basico_Filiais.MinWidth = 480
        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me
        Animar_Altura(Target, Target.ActualHeight, _Busca_Basico_Filiais.MinHeight, Nothing, Convert.ToInt32(Tempo), 0,
                      Sub()
                          Target.Height = _Busca_Basico_Filiais.MinHeight
                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = _Busca_Basico_Filiais.MinWidth
                      End Sub, False)
        Animar_Largura(Target, Target.ActualWidth, _Busca_Basico_Filiais.MinWidth, Nothing, Convert.ToInt32(Tempo), 0,
                       Sub()
                           _Busca_Basico_Filiais.Opacity = 0
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, Convert.ToInt32(Tempo), 0, Nothing, True)
                           Target.Width = _Busca_Basico_Filiais.MinWidth
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = _Busca_Basico_Filiais.MinHeight
                       End Sub, False)
    End Sub

    ''' <summary>
    ''' Only the first entity in the list is used; an empty list makes First throw an
    ''' InvalidOperationException. Desabilita_Buscas is set around the writes of Ordem, Codigo and
    ''' Nome and cleared after them.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of Filiais)) Handles _Busca_Basico_Filiais.Selecionou_Entidade
        If Entidades_Selecionada IsNot Nothing Then
            _Controlador.Detalhe_Filial.Desabilita_Buscas = True
            _Controlador.Detalhe_Filial.Valor_Salvar = Entidades_Selecionada.First.Ordem
            _Controlador.Detalhe_Filial.Valor_Chave = Entidades_Selecionada.First.Codigo
            _Controlador.Detalhe_Filial.Valor_Detalhe = Entidades_Selecionada.First.Nome
            _Controlador.Detalhe_Filial.Desabilita_Buscas = False
        End If

        ' This resize runs whether or not an entity was selected, so a Nothing selection still
        ' restores the 310 by 480 layout.
        _Busca_Basico_Filiais.MinHeight = 310
        _Busca_Basico_Filiais.MinWidth = 480
        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me
        Animar_Altura(Target, Target.ActualHeight, _Busca_Basico_Filiais.MinHeight, Nothing, Convert.ToInt32(Tempo), 0,
                      Sub()
                          Target.Height = _Busca_Basico_Filiais.MinHeight
                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = _Busca_Basico_Filiais.MinWidth
                      End Sub, False)
        Animar_Largura(Target, Target.ActualWidth, _Busca_Basico_Filiais.MinWidth, Nothing, Convert.ToInt32(Tempo), 0,
                       Sub()
                           _Busca_Basico_Filiais.Opacity = 0
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, Convert.ToInt32(Tempo), 0, Nothing, True)
                           Target.Width = _Busca_Basico_Filiais.MinWidth
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = _Busca_Basico_Filiais.MinHeight
                       End Sub, False)
    End Sub

    ''' <summary>
    ''' Register counterpart of the branch close handler, with the same 310 by 480 target and
    ''' fade-in.
    ''' </summary>
    Private Sub _Busca_Basico_Caixas_Fechou_Janela() Handles _Busca_Basico_Caixas.Fechou_Janela
        _Busca_Basico_Caixas.MinHeight = 310
        _Busca_Basico_Caixas.MinWidth = 480
        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me
        Animar_Altura(Target, Target.ActualHeight, _Busca_Basico_Caixas.MinHeight, Nothing, Convert.ToInt32(Tempo), 0,
                      Sub()
                          Target.Height = _Busca_Basico_Caixas.MinHeight
                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = _Busca_Basico_Caixas.MinWidth
                      End Sub, False)
        Animar_Largura(Target, Target.ActualWidth, _Busca_Basico_Caixas.MinWidth, Nothing, Convert.ToInt32(Tempo), 0,
                       Sub()
                           _Busca_Basico_Caixas.Opacity = 0
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Caixas, Convert.ToInt32(Tempo), 0, Nothing, True)
                           Target.Width = _Busca_Basico_Caixas.MinWidth
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = _Busca_Basico_Caixas.MinHeight
                       End Sub, False)
    End Sub

    ''' <summary>
    ''' Same pattern for registers: the first entity's Ordem, Codigo and Nome are written while
    ''' Desabilita_Buscas is set, and the resize runs either way.
    ''' </summary>
    Private Sub _Busca_Basico_Caixas_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of Caixas)) Handles _Busca_Basico_Caixas.Selecionou_Entidade
        If Entidades_Selecionada IsNot Nothing Then
            _Controlador.Detalhe_Caixa.Desabilita_Buscas = True
            _Controlador.Detalhe_Caixa.Valor_Salvar = Entidades_Selecionada.First.Ordem
            _Controlador.Detalhe_Caixa.Valor_Chave = Entidades_Selecionada.First.Codigo
            _Controlador.Detalhe_Caixa.Valor_Detalhe = Entidades_Selecionada.First.Nome
            _Controlador.Detalhe_Caixa.Desabilita_Buscas = False
        End If

        _Busca_Basico_Caixas.MinHeight = 310
        _Busca_Basico_Caixas.MinWidth = 480
        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me
        Animar_Altura(Target, Target.ActualHeight, _Busca_Basico_Caixas.MinHeight, Nothing, Convert.ToInt32(Tempo), 0,
                      Sub()
                          Target.Height = _Busca_Basico_Caixas.MinHeight
                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = _Busca_Basico_Caixas.MinWidth
                      End Sub, False)
        Animar_Largura(Target, Target.ActualWidth, _Busca_Basico_Caixas.MinWidth, Nothing, Convert.ToInt32(Tempo), 0,
                       Sub()
                           _Busca_Basico_Caixas.Opacity = 0
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Caixas, Convert.ToInt32(Tempo), 0, Nothing, True)
                           Target.Width = _Busca_Basico_Caixas.MinWidth
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = _Busca_Basico_Caixas.MinHeight
                       End Sub, False)
    End Sub

#End Region

#Region "Clientes"

    ''' <summary>
    ''' Builds a new client search on each click, with three layouts (simple, medium and complete)
    ''' and "Nome" as a setting. The WithEvents field then routes Terminou_Pesquisa to the handler
    ''' below.
    ''' </summary>
    Private Sub Cliente_Codigo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles _
            Cliente_Codigo.Clicou_Lupa
        Dim Duration As Decimal = 100
        _Pesquisa_Clientes = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                    "Clientes - Busca",
                    {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                    "Estilo_Expander_Busca_Financeiro",
                    "Estilo_Borda_Externa_Financeiro",
                    "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                    Ambiente.Versao_Shop.Padrao, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Layout switches after opening reach ClienteTemplateChanged, which keeps photo loading in
        ' step with the active layout.
        AddHandler _Pesquisa_Clientes.Alterou_Template, AddressOf ClienteTemplateChanged
        ' Photos are loaded only when the search starts in the complete layout; later changes go
        ' through Alterou_Template.
        _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = (_Pesquisa_Clientes.Layout_Inicial = "Busca_Completa_CliFor")
        With _Pesquisa_Clientes.Controlador.Controlador_Filtro
            ' Limpar_Propriedades runs first so only the flags set next apply: client type only,
            ' active records, 3 records per page.
            .Limpar_Propriedades()
            .Tipo_Cliente = True : .Tipo_Comissionado = False : .Tipo_Outros = False : .Tipo_Revendedor = False : .Tipo_Fornecedor = False : .Tipo_Funcionario = False : .Todos_Ativo_Inativo = False
            .Registros_Pagina = 3
            .Ativo = True

        End With

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me
        ' The search's own minimum size is the target. Abrir_Selecao runs in the width animation's
        ' completion, so the panel opens only after the resize, starts at Opacity 0 and then fades
        ' in over the same 100.
        Animar_Altura(Target, Target.ActualHeight, _Pesquisa_Clientes.Altura_Minima, Nothing, Convert.ToInt32(Duration), 0,
                      Sub()
                          Target.Height = _Pesquisa_Clientes.Altura_Minima
                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = _Pesquisa_Clientes.Largura_Minima
                      End Sub, False)
        Animar_Largura(Target, Target.ActualWidth, _Pesquisa_Clientes.Largura_Minima, Nothing, Convert.ToInt32(Duration), 0,
                       Sub()
                           _Pesquisa_Clientes.Opacity = 0
                           _Pesquisa_Clientes.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_Inicial, Cliente_Codigo.Text, New Thickness(30, 40, 30, 40), Cliente_Codigo,
                                                            False, True, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Clientes, Convert.ToInt32(Duration), 0, Nothing, True)
                           Target.Width = _Pesquisa_Clientes.Largura_Minima
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = _Pesquisa_Clientes.Altura_Minima
                       End Sub, False)
    End Sub

    ''' <summary>
    ''' True only for "Busca_Completa_CliFor"; the simple and medium layouts turn photo loading off.
    ''' </summary>
    Private Sub ClienteTemplateChanged(send As Object, Nome_Template As String)
        _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
    End Sub

    ''' <summary>
    ''' This control shrinks back first, whatever the outcome. A cancel or a Nothing selection
    ''' returns focus to the client code field. Otherwise only Valor_Salvar is written, through a
    ''' DirectCast that throws if the entity is not a Cli_For.
    ''' </summary>
    Private Sub _Pesquisa_Clientes_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Clientes.Terminou_Pesquisa
        Dim Duration As Decimal = 100
        Dim Target As FrameworkElement = Me
        Animar_Altura(Target, Target.ActualHeight, Tela_Raiz.MinHeight, Nothing, Convert.ToInt32(Duration), 0, Sub() Target.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Target, Target.ActualWidth, Tela_Raiz.MinWidth, Nothing, Convert.ToInt32(Duration), 0, Sub() Target.Width = Tela_Raiz.MinWidth, True)
        If Cancelado = True Or Entidade_Selecionada Is Nothing Then
            Cliente_Codigo.Focus()
        Else
            _Controlador.Detalhe_Cli_For.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
        End If

    End Sub

#End Region

#Region "Vendedor"

    Private Sub Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Vendedor_Codigo.Clicou_Lupa
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
        "Vendedores  - Busca",
        {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
        "Estilo_Expander_Busca_Financeiro",
        "Estilo_Borda_Externa_Financeiro",
        "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
        Ambiente.Versao_Shop.Padrao, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, AddressOf FuncionarioTemplateChanged

        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = True
            .Registros_Pagina = 3
        End With

        _Pesquisa_Funcionarios.MinHeight = 500
        _Pesquisa_Funcionarios.MinWidth = 900
        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me
        Animar_Altura(Target, Target.ActualHeight, _Pesquisa_Funcionarios.MinHeight, Nothing, Convert.ToInt32(Tempo), 0,
                      Sub()
                          Target.Height = _Pesquisa_Funcionarios.MinHeight
                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = _Pesquisa_Funcionarios.MinWidth
                      End Sub, False)
        Animar_Largura(Target, Target.ActualWidth, _Pesquisa_Funcionarios.MinWidth, Nothing, Convert.ToInt32(Tempo), 0,
                       Sub()
                           _Pesquisa_Funcionarios.Opacity = 0
                           _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_Inicial, Vendedor_Codigo.Text, New Thickness(10, 10, 10, 10), Vendedor_Codigo,
                                                                False, True, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Funcionarios, Convert.ToInt32(Tempo), 0, Nothing, True)
                           Target.Width = _Pesquisa_Funcionarios.MinWidth
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = _Pesquisa_Funcionarios.MinHeight
                       End Sub, False)
    End Sub

    ''' <summary>
    ''' Photos load only in the "Busca_Completa_Funcionarios" layout.
    ''' </summary>
    Private Sub FuncionarioTemplateChanged(send As Object, Nome_Template As String)
        _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
    End Sub

    ''' <summary>
    ''' The shrink animation starts before the cancel and Nothing checks, so the layout is restored
    ''' even when nothing is chosen. The salesperson's Apelido, not a name field, becomes the detail
    ''' text.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        Dim Target As FrameworkElement = Me
        Animar_Altura(Target, Target.ActualHeight, Tela_Raiz.MinHeight, Nothing, Convert.ToInt32(Tempo), 0, Sub() Target.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Target, Target.ActualWidth, Tela_Raiz.MinWidth, Nothing, Convert.ToInt32(Tempo), 0, Sub() Target.Width = Tela_Raiz.MinWidth, True)
        If Cancelado = True Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        _Controlador.Detalhe_Vendedor.Desabilita_Buscas = True
        _Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
        _Controlador.Detalhe_Vendedor.Desabilita_Buscas = False
    End Sub

#End Region

#Region "KeyDown"

    ''' <summary>
    ''' Handled is set to True up front and reset only in Case Else. So P without Ctrl and Escape
    ''' stop here, while every other key keeps routing.
    ''' </summary>
    Private Sub Tela_Rel_Contas_Receber_Cheques_Emissao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' The Control bit is tested alone, so Ctrl+Shift+P also prints.
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                ' Checking IsEnabled keeps the shortcut from starting a second print while one is
                ' pending.
                If Ctrl Then If btn_Imprimir.IsEnabled Then btn_Imprimir_Click()

            ' Escape closes the screen through Botoes_Controle_Tela.Fechar, even while a search
            ' panel is open.
            Case Key.Escape : Botoes_Controle_Tela.Fechar()
            Case Else : e.Handled = False
        End Select
    End Sub

#End Region

End Class
