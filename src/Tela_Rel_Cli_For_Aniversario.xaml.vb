' Report screen for client and supplier birthdays. It validates a day range, a month and, when one
' branch is chosen, a client branch, then runs the controller's search behind a waiting spinner
' and opens the report once the controller raises Pesquisa_Concluida. Controlador is both the
' DataContext and the event source, so the values the bound fields fill in are the ones the
' validation reads. Tela_Espera is shown when printing starts and hidden on whichever path ends
' the search. The two branch lookups resize the screen to fit the search panel and shrink it back
' when that panel unloads.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Excecao
Imports JaltaRio_Classe_Dados

Public Class Tela_Rel_Cli_For_Aniversario
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

#Region " Propriedades "

    ''' <summary>
    ''' WithEvents is what lets Controlador_Pesquisa_Concluida attach through its Handles clause.
    ''' This same instance becomes the DataContext in the constructor.
    ''' </summary>
    Public WithEvents Controlador As Classe_Cli_For_Aniversario = New Classe_Cli_For_Aniversario
#End Region

    ''' <summary>
    ''' One spinner instance for the screen. It is shown in btnImprimir_Click and hidden either by
    ''' the Catch in that method or by Controlador_Pesquisa_Concluida.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()
        InitializeComponent()
        ' Assigned after InitializeComponent, so the XAML bindings resolve against Controlador.
        DataContext = Controlador
    End Sub

#Region " Rotinas de Tela "

    ''' <summary>
    ''' Has no parameters so the KeyDown handler can call it directly. It runs in two phases:
    ''' validation, which exits early after showing a dialog, and then the search itself.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Clears the error messages from earlier attempts, so only the field that fails now is
        ' marked.
        Funcoes.Limpa_Mensagens_Erro(Me)

        Dim Controle_Foco As Object = Nothing
        Dim Mensagem_Erro As String = ""

        ' The zero values are never used. Each day is read only after its own Nothing check has
        ' passed.
        Dim DiaInicial, DiaFinal As Int32
        DiaInicial = 0
        DiaFinal = 0

        Try

            ' Checks run in screen order and the first failure wins. If both days are blank, only
            ' Dia Inicial is flagged.
            If IsNothing(Controlador.Dia_Inicial) Then Throw New Campo_Obrigatorio_Branco("Dia Inicial")
            DiaInicial = Controlador.Dia_Inicial
            If IsNothing(Controlador.Dia_Final) Then Throw New Campo_Obrigatorio_Branco("Dia Final")
            DiaFinal = Controlador.Dia_Final

            ' For example, Dia_Inicial 20 with Dia_Final 10 throws here. Equal days, such as 15
            ' and 15, pass the check.
            If DiaInicial > DiaFinal Then
                Throw New Campo_Incorreto("Dia Inicio maior que Dia Fim", "O campo 'Dia Inicial' não pode ser superior ao campo 'Dia Final'. Favor corrigir.")
            End If

            If IsNothing(Controlador.Mes) Then Throw New Campo_Obrigatorio_Branco("Mês")

            ' The client branch is required only when Apenas_Uma_Filial is set. Otherwise
            ' Detalhe_Filial_Cliente is not checked.
            If Controlador.Apenas_Uma_Filial Then
                If Controlador.Detalhe_Filial_Cliente.Valor_Salvar Is Nothing Then Throw New Campo_Obrigatorio_Branco("Filial do Cliente")
            End If

        Catch ex As Campo_Incorreto
            ' Nome_Campo is matched against the exact text passed as the exception's first
            ' argument when it was thrown. A mismatch leaves no field marked, and the dialog opens
            ' with Controle_Foco still Nothing.
            Select Case ex.Nome_Campo
                Case "Dia Inicio maior que Dia Fim"
                    Controle_Foco = Me.Dia_Inicial
                    Me.Dia_Inicial.Mensagem_Erro = ex.Message

            End Select

            ' Controle_Foco goes to the dialog as the element to focus. Exit Sub keeps an invalid
            ' filter from reaching the search.
            Dim Tela_Msg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Controle_Foco, False, "", True, False)
            Exit Sub

        Catch ex As Campo_Obrigatorio_Branco
            ' Each field name thrown in the Try has its own Case here, and each Case picks the
            ' control to mark and focus.
            Select Case ex.Nome_Campo
                Case "Dia Inicial"
                    Controle_Foco = Me.Dia_Inicial
                    Me.Dia_Inicial.Mensagem_Erro = ex.Message

                Case "Dia Final"
                    Controle_Foco = Me.Dia_Final
                    Me.Dia_Final.Mensagem_Erro = ex.Message

                Case "Mês"
                    Controle_Foco = Me.cboMes
                    Me.cboMes.Mensagem_Erro = ex.Message

                Case "Filial do Cliente"
                    Controle_Foco = Me.Busca_Filial_Cliente
                    Me.Busca_Filial_Cliente.Mensagem_Erro = ex.Message

            End Select

            Dim Tela_Msg = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Controle_Foco, False, "", True, False)
            Exit Sub

        End Try

        Try

            ' The spinner must be hidden later by Controlador_Pesquisa_Concluida or by the Catch
            ' below. Otherwise it stays on screen.
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Nothing here opens the report. That happens in the Pesquisa_Concluida handler.
            Controlador.Executa_Pesquisa(Nothing, 0, False, False, False, False, False)

            Dim Msg As String = "Imprimiu relatório"

            ' The log entry is written whenever Executa_Pesquisa returns without throwing. This is
            ' independent of whether the completion event reports an exception.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorio, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Rel_Cli_For_Aniversario, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimiu, Msg)

        Catch ex As Exception
            ' Validation has already passed at this point, so Controle_Foco is still Nothing and
            ' no field receives focus.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' e.Handled starts as True and is set back to False for any key this handler does not use, so
    ''' those keys still reach the controls.
    ''' </summary>
    Private Sub Tela_Rel_Cli_For_Aniversario_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        ' The bitmask test also accepts Ctrl together with other modifiers, so Ctrl+Shift+P prints
        ' too.
        Dim Ctrl As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            Case Windows.Input.Key.P

                If Ctrl Then
                    ' Checking IsEnabled keeps the shortcut from printing while the button is
                    ' disabled.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Windows.Input.Key.Escape

                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Rel_Cli_For_Aniversario_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method lives on for each instance. If Loaded fires again,
        ' focus is not moved back to Dia_Inicial.
        Static Ja_Carregado As Boolean = False
        If Ja_Carregado Then
            Exit Sub
        End If
        Ja_Carregado = True

        Dia_Inicial.Focus()

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        ' On a search error, the message is shown and focus moves to the next element. The spinner
        ' is hidden, and the report is never opened.
        If Not e.Exception Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            Exit Sub
        End If

        ' Retorno_Foco is assigned before the report is opened, so it is already set when
        ' Chamada_Abrir_Relatorio_Contato runs.
        Relatorio.Retorno_Foco = Me.btnImprimir
        Controlador.Chamada_Abrir_Relatorio_Contato()
        Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

    End Sub

#Region " Sub Tela(Buscas/Cadastros) "

    ''' <summary>
    ''' Opens the branch lookup and then finds the first Tela_Busca_Basicos(Of Filiais, Filiais)
    ''' among Tela_Raiz.Children to size the screen around it. If none is found, the sizes are left
    ''' unchanged.
    ''' </summary>
    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", btnImprimir, Nothing,
                                    Me.Busca_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Me.Busca_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Verde_Claro, Nothing, 0, True, True, True, "")

        Dim Tela As S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Filiais, Filiais) = (From telas As UIElement In Tela_Raiz.Children.Cast(Of Object) Where TypeOf telas Is S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Filiais, Filiais) Select telas).FirstOrDefault

        If Tela Is Nothing Then Exit Sub

        Dim Janela As Window = Janela_Responsavel
        Dim Alvo As FrameworkElement = Me

        ' The height is 392 plus the vertical padding and the width is 508 plus the horizontal
        ' padding. With a padding of 10 on every side, the screen grows to 412 high and 528 wide.
        Dim Tamanho_Minimo As Decimal = 392 + (Tela.Padding.Top + Tela.Padding.Bottom)
        Dim Tamanho_Maximo As Decimal = 508 + (Tela.Padding.Right + Tela.Padding.Left)

        ' When the lookup panel unloads, the screen animates back to Tela_Raiz.MinHeight and
        ' MinWidth over 100 ms. The completion callbacks then set those exact values.
        AddHandler Tela.Unloaded, Sub()
                                      Modulo_Animacoes.Animar_Altura(Alvo, CInt(Alvo.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Alvo.Height = Tela_Raiz.MinHeight, True)
                                      Modulo_Animacoes.Animar_Largura(Alvo, CInt(Alvo.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Alvo.Width = Tela_Raiz.MinWidth, True)
                                  End Sub

        AddHandler Tela.Loaded, Sub()
                                    ' The animations run over 100 ms. Each completion callback
                                    ' sets the final size exactly, because a CInt-rounded
                                    ' animation target can differ from the Decimal size. The
                                    ' window width is set in the height callback and the window
                                    ' height in the width callback.
                                    Modulo_Animacoes.Animar_Altura(Alvo, CInt(Alvo.ActualHeight), CInt(Tamanho_Minimo), Nothing, 100, 0,
                                                                   Sub()
                                                                       Alvo.Height = CDbl(Tamanho_Minimo)
                                                                       ' The host window is resized only when it is a
                                                                       ' JaltaRioJanela_Host. Otherwise only this screen
                                                                       ' changes size.
                                                                       If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                           Janela.Width = CDbl(Tamanho_Maximo)
                                                                       End If
                                                                   End Sub, False)
                                    Modulo_Animacoes.Animar_Largura(Alvo, CInt(Alvo.ActualWidth), CInt(Tamanho_Maximo), Nothing, 100, 0,
                                                                    Sub()
                                                                        Alvo.Width = CDbl(Tamanho_Maximo)
                                                                        If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                            Janela.Height = CDbl(Tamanho_Minimo)
                                                                        End If
                                                                    End Sub, False)
                                End Sub


    End Sub

    ''' <summary>
    ''' Same flow as Busca_Filial_Clicou_Lupa, but it fills Detalhe_Filial_Cliente, which the print
    ''' validation requires when Apenas_Uma_Filial is set. CheckBox1 takes the argument position
    ''' where the other lookup passes btnImprimir.
    ''' </summary>
    Private Sub Busca_Filial_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Filial_Cliente.Clicou_Lupa

        Controlador.Detalhe_Filial_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", CheckBox1, Nothing,
                                    Me.Busca_Filial_Cliente.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Me.Busca_Filial_Cliente, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Verde_Claro, Nothing, 0, True, True, True, "")

        Dim Tela As S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Filiais, Filiais) = (From telas As UIElement In Tela_Raiz.Children.Cast(Of Object) Where TypeOf telas Is S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Filiais, Filiais) Select telas).FirstOrDefault

        If Tela Is Nothing Then Exit Sub

        Dim Janela As Window = Janela_Responsavel
        Dim Alvo As FrameworkElement = Me

        ' Uses the same sizing as the other lookup: 392 and 508 plus the panel's padding.
        Dim Tamanho_Minimo As Decimal = 392 + (Tela.Padding.Top + Tela.Padding.Bottom)
        Dim Tamanho_Maximo As Decimal = 508 + (Tela.Padding.Right + Tela.Padding.Left)

        AddHandler Tela.Unloaded, Sub()
                                      Modulo_Animacoes.Animar_Altura(Alvo, CInt(Alvo.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Alvo.Height = Tela_Raiz.MinHeight, True)
                                      Modulo_Animacoes.Animar_Largura(Alvo, CInt(Alvo.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Alvo.Width = Tela_Raiz.MinWidth, True)
                                  End Sub

        AddHandler Tela.Loaded, Sub()
                                    Modulo_Animacoes.Animar_Altura(Alvo, CInt(Alvo.ActualHeight), CInt(Tamanho_Minimo), Nothing, 100, 0,
                                                                   Sub()
                                                                       Alvo.Height = CDbl(Tamanho_Minimo)
                                                                       If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                           Janela.Width = CDbl(Tamanho_Maximo)
                                                                       End If
                                                                   End Sub, False)
                                    Modulo_Animacoes.Animar_Largura(Alvo, CInt(Alvo.ActualWidth), CInt(Tamanho_Maximo), Nothing, 100, 0,
                                                                    Sub()
                                                                        Alvo.Width = CDbl(Tamanho_Maximo)
                                                                        If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                            Janela.Height = CDbl(Tamanho_Minimo)
                                                                        End If
                                                                    End Sub, False)
                                End Sub


    End Sub

#End Region

#Region " Cabeçalho "

    ''' <summary>
    ''' Before docking, a JaltaRioJanela_Host window is made non-resizable. Any other window type is
    ''' left as it is.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Acoplar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        Dim Janela As Window = Janela_Responsavel
        If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
            Janela.ResizeMode = Windows.ResizeMode.NoResize
        End If
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Maximizar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Maximizar
        ' Maximizing is always cancelled for this screen.
        e.Cancelar = True
    End Sub

#End Region

#End Region

End Class
