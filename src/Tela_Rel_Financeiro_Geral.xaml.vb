' Runs a general financial report screen whose DataContext is a Classe_Financeiro_Geral_Relatorio
' controller. The print button or Ctrl+P asks the controller to search, and validation exceptions
' from that search are shown in a dialog, marking the Filial field when it is the cause. When the
' controller raises Terminou_Busca, a wait indicator is shown while the print is logged and the
' report opened. The Filial magnifier opens a branch search screen and animates this screen to fit
' it, shrinking back to the root's minimum size when it unloads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRioControls
Imports System.Windows.Controls.Primitives

Partial Public Class Tela_Rel_Financeiro_Geral
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Inicializador"

    Private Tempo As Decimal = 100
    ''' <summary>
    ''' Declared WithEvents so Controlador_Pesquisa_Concluida can handle its Terminou_Busca event;
    ''' one instance lives as long as the screen.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Financeiro_Geral_Relatorio

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador
    End Sub

#End Region

#Region "Métodos de Atalhos"

    Private Sub Tela_Rel_Financeiro_Geral_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Starts the cursor in the branch field, the only field the validation handling below
        ' marks.
        Text_Filial.Focus()
    End Sub

    Private Sub Tela_Rel_Financeiro_Geral_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Assume the key is consumed; branches that don't act on it reset Handled so it keeps
        ' routing.
        e.Handled = True
        ' Masking with Control means Ctrl pressed together with Shift or Alt still counts.
        Dim ctrl_press As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key

            'Botão Imprimir
            Case Key.P
                If ctrl_press Then
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            'Botão Cancelar
            Case Key.Escape
                ' Escape stays handled even when the control buttons are disabled, so nothing else
                ' reacts to it.
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Financeiro_Geral_PreviewMouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Swallows double-clicks in the tunnelling phase so the control buttons' children never
        ' receive them.
        e.Handled = True

    End Sub

#End Region

#Region "Métodos"

    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Terminou_Busca

        ' A fresh wait indicator for each completed search; Exibir_Tela shows it and receives the
        ' async callback below.
        Dim Espera_Circular As New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(Espera_Circular, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
                                     Async Sub()
                                         ' The current branch's small logo is read on a
                                         ' thread-pool thread, off the UI thread.
                                         Await Task.Run(Sub()
                                                            Dim Logotipo As String = ""
                                                            Logotipo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                                            ' Queued back onto the UI thread, where btnImprimir
                                                            ' and Relatorio live; Retorno_Foco is assigned
                                                            ' before Abrir_Relatorio runs.
                                                            Dispatcher.BeginInvoke(Sub()
                                                                                       Relatorio.Retorno_Foco = btnImprimir
                                                                                       S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro, S9_Classe_Dados.Util.Log.[Enum].Telas.Tela_Rel_Financeiro_Geral, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, "Imprimiu relatório")
                                                                                       Controlador.Abrir_Relatorio()
                                                                                   End Sub)
                                                        End Sub)
                                     End Sub, Nothing, True, Nothing)

    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Clears error messages left on fields by a previous attempt before validating again.
        Limpa_Mensagens_Erro(Me)

        ' The dialog target defaults to the print button and is swapped for Text_Filial only when
        ' the failing field is the branch.
        Dim obj As Object = btnImprimir

        Try
            ' Validation failures arrive as exceptions; the catches go from most specific to
            ' Exception, so their order matters.
            Controlador.Pesquisar_Financeiro_Geral()
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only the name "Filial" is mapped; any other blank field shows the dialog without
            ' marking a field.
            Select Case ex.Nome_Campo
                Case "Filial"
                    obj = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, obj, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                ' Incorrect-field errors name the branch "Filial Acesso", a different key from the
                ' blank-field case; other names mark nothing.
                Case "Filial Acesso"
                    obj = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, obj, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, obj, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region

#Region "Métodos Dos Campos"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        ' The controller owns the branch lookup helper; Selecionar opens the "Filiais - Busca"
        ' screen with Text_Filial's current text and Text_Filial itself among its arguments.
        Dim Detalhe_Filial_Aux As Detalhes_Sub_Tabela(Of Filiais) = Controlador.Detalhe_Filial
        Detalhe_Filial_Aux.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Check_Nao_Incluir_Saldo, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 40), Text_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, False, True, True, "")
        ' Finds the branch search screen among Tela_Raiz's children by exact type match, so
        ' subclasses are skipped; FirstOrDefault gives Nothing when none is present.
        Dim Tela_Acoplavel As Tela_Busca_Basicos(Of Filiais, Filiais) = CType((From Telas As UIElement In Tela_Raiz.Children
                                                                               Where Telas.GetType = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                                                               Select Telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))
        ' Without a search screen in the root, no resize handlers are attached.
        If Not Tela_Acoplavel Is Nothing Then
            Dim Janela As Window = Janela_Responsavel
            Dim Elemento As FrameworkElement = Me
            ' Target size is a fixed 392 by 508 plus the screen's padding: with 40 top and 40
            ' bottom, Altura is 472; with 10 left and 10 right, Largura is 528.
            Dim Altura As Decimal = CDec(392 + (Tela_Acoplavel.Padding.Top + Tela_Acoplavel.Padding.Bottom))
            Dim Largura As Decimal = CDec(508 + (Tela_Acoplavel.Padding.Right + Tela_Acoplavel.Padding.Left))

            ' On unload the screen animates back and settles exactly at the root's minimum size,
            ' undoing the growth below.
            AddHandler Tela_Acoplavel.Unloaded, Sub()
                                                    Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                                                   Sub()
                                                                                       Elemento.Height = Tela_Raiz.MinHeight
                                                                                   End Sub, True)
                                                    Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                                                    Sub()
                                                                                        Elemento.Width = Tela_Raiz.MinWidth
                                                                                    End Sub, True)
                                                End Sub

            ' When the popup loads, the screen grows to the target size. The window itself is
            ' resized only when it is a JaltaRioJanela_Host.
            AddHandler Tela_Acoplavel.Loaded, Sub()
                                                  Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Altura), Nothing, 100, 0,
                                                                                 Sub()
                                                                                     Elemento.Height = CDbl(Altura)
                                                                                     ' The height animation's completion sets the window
                                                                                     ' width and the width animation's sets its height,
                                                                                     ' so the host window has both only after both
                                                                                     ' finish.
                                                                                     If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                         Janela.Width = CDbl(Largura)
                                                                                     End If
                                                                                 End Sub, False)
                                                  Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Largura), Nothing, 100, 0,
                                                                                  Sub()
                                                                                      Elemento.Width = CDbl(Largura)
                                                                                      If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                          Janela.Height = CDbl(Altura)
                                                                                      End If
                                                                                  End Sub, False)
                                              End Sub
        End If
    End Sub

#End Region

End Class
