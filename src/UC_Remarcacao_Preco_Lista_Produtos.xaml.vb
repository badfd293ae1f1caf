' Shows a grid of products for one remarking rule at a time on behalf of a parent
' Tela_Remarcacao_Preco, using the list controller that the parent creates. The constructor shows
' the starting rule, and every later step goes through Remarcar_Precos, which asks the controller
' to move on and closes this control once the controller has no rules. Saving starts a chain of
' dialogs: a saved-count notice, then an optional or automatic XML export of the destination
' prices, and the next rule appears only when that chain ends. Printing opens a report built from
' the current products and the source and destination tables.
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports System.ComponentModel

Public Class UC_Remarcacao_Preco_Lista_Produtos

#Region "Atributos"

    ''' <summary>
    ''' Value written to every product's Remarcar flag on the next select-all click; it flips after
    ''' each click, so starting from False the first click clears all flags and the second sets
    ''' them.
    ''' </summary>
    Private _Atual As Boolean = False

    ''' <summary>
    ''' Assigning a new Dialogo to one of these WithEvents fields connects its Dialogo_Concluido to
    ''' the matching handler below, and that is how each dialog passes control to the next step.
    ''' </summary>
    Private WithEvents _Dialogo_Exportar As Dialogo

    Private WithEvents _Controlador As Classe_Remarcacao_Preco_Lista_Produtos

    Private WithEvents _Dialogo_Erro As Dialogo

    Private WithEvents _Dialogo_Precos_Gravados As Dialogo

    Private _Tela_Pai As Tela_Remarcacao_Preco

    Private _Espera_Lista_Produtos As New Espera_Circular

    Private WithEvents Controlador_Relatorio As New Classe_Relatorio_Remarcacao_Preco

    ''' <summary>
    ''' Set when the XML export throws, and cleared after the error dialog has closed and the next
    ''' rule has been shown; the export dialog handler checks it before it advances.
    ''' </summary>
    Private _Ocorreu_Erro As Boolean = False

#End Region

#Region "Eventos"

    Sub New(Tela_Pai As Tela_Remarcacao_Preco)

        ' Essa chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().

        _Tela_Pai = Tela_Pai

        ' The parent must create the list controller before the next line reads it, so that
        ' _Controlador and the parent's Controlador_Lista_Produtos refer to the same object; the
        ' code below uses both names.
        _Tela_Pai.Controlador.Inicializa_Controlador_Lista_Produtos()

        _Controlador = _Tela_Pai.Controlador.Controlador_Lista_Produtos

        _Controlador.Indice = 0

        ' Passes False, where every user action passes True, to show the starting rule; if the
        ' controller has no rules the control closes at once.
        Remarcar_Precos(False)

    End Sub

    Private Sub B_Marcar_Desmarcar_Todos_Click(sender As Object, e As RoutedEventArgs) Handles B_Marcar_Desmarcar_Todos.Click

        Marcar_Desmarcar_Remarcacao()

    End Sub

    Private Sub UC_Remarcacao_Preco_Lista_Produtos_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Only Escape is consumed, and only when B_Voltar is enabled; every other key is set back
        ' to unhandled so it keeps routing.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                If B_Voltar.IsEnabled = True Then
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False

        End Select


    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Hides this control and, in the callback, gives focus back to the parent's B_Remarcar
        ' button.
        Ocultar_Tela(Me, 200, 0, True, Sub() _Tela_Pai.B_Remarcar.Focus())

    End Sub

    Private Sub B_Remarca_Proximo_Click() Handles B_Remarca_Proximo.Click

        Gravar_Lista()

    End Sub

    Private Sub _Dialogo_Exportar_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Exportar.Dialogo_Concluido

        ' On Sim the export runs first, and Gravar_XML advances by itself through its success
        ' dialog's callback or the error dialog's handler, so the advance below runs only for
        ' other answers.
        If Dialogo.Botao_Selecionado = "Sim" Then
            Gravar_XML()
        End If

        If Not _Ocorreu_Erro AndAlso Dialogo.Botao_Selecionado <> "Sim" Then
            Remarcar_Precos(True)
        End If

    End Sub

    Private Sub B_NaoRemarcar_Proximo_Click() Handles B_NaoRemarcar_Proximo.Click

        Remarcar_Precos(True)

    End Sub

    Private Sub _Dialogo_Precos_Gravados_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Precos_Gravados.Dialogo_Concluido

        ' Asking takes precedence over always exporting; both need a non-empty product list and
        ' Habilita_Funcoes_Corporate_Plus, and otherwise the next rule is shown directly.
        If _Controlador.Lista_Produtos.Count > 0 AndAlso _Tela_Pai.Controlador.Controlador_Configuracoes.PERGUNTAR_AO_EXPORTAR_XML And _Tela_Pai.Controlador.Habilita_Funcoes_Corporate_Plus Then
            _Dialogo_Exportar = New Dialogo(Tela_Raiz_Lista_Produtos, Tela_Em_Si_Lista_Produtos, "Exportar", "Deseja exportar os preços da Tabela de Destino antes da alteração?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Sim", Tamanhos_Dialogo_Modal.Media, , B_Remarca_Proximo)
        Else
            If _Controlador.Lista_Produtos.Count > 0 AndAlso _Tela_Pai.Controlador.Controlador_Configuracoes.SEMPRE_EXPORTAR_XML And _Tela_Pai.Controlador.Habilita_Funcoes_Corporate_Plus Then
                Gravar_XML()
            Else
                Remarcar_Precos(True)
            End If
        End If

    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        Try

            Dim Espera_Relatorio As New Espera_Circular

            ' The wait indicator is shown over this control, and the report is opened from its
            ' callback through Dispatcher.BeginInvoke, which queues the work onto the UI thread.
            Exibir_Tela(Espera_Relatorio, _Tela_Pai.Tela_Raiz, Me.Tela_Em_Si_Lista_Produtos, False, 300, 0, True, _
            Sub()
                Dim Caminho_Logotipo As String = ""
                Caminho_Logotipo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena()

                Me.Dispatcher.BeginInvoke(Sub()

                                              Relatorio.Retorno_Foco = Me.B_Remarca_Proximo

                                              Controlador_Relatorio.Abrir_Relatorio_Remarcacao_Precos(_Controlador.Lista_Produtos, _Controlador.Tabela_Origem, _Controlador.Tabela_Destino)


                                          End Sub)

            End Sub)

        Catch ex As Exception

        End Try

    End Sub


    Private Sub Controlador_Relatorio_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador_Relatorio.Pesquisa_Concluida

        e.Handled = True

        ' On failure the message is shown and focus moves to the next control; on success the
        ' report is opened again, this time from the report controller's own list and tables.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, _
                                   "Atenção", _
                                   e.Exception.Message, _
                                   Tamanho:=Tamanhos_Dialogo_Modal.Media, _
                                   CallBack_Botao:=Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), _
                                   Fechado_Pelo_Usuario:=True)
            Exit Sub
        End If

        Dim Espera_Relatorio As New Espera_Circular

        Exibir_Tela(Espera_Relatorio, _Tela_Pai.Tela_Raiz, Me.Tela_Em_Si_Lista_Produtos, False, 300, 0, True, _
        Sub()
            Dim Caminho_Logotipo As String = ""
            Caminho_Logotipo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena()

            Me.Dispatcher.BeginInvoke(Sub()

                                          Relatorio.Retorno_Foco = Me.B_Remarca_Proximo

                                          Controlador_Relatorio.Abrir_Relatorio_Remarcacao_Precos(Controlador_Relatorio.Lista, Controlador_Relatorio.Controlador_Lista_Produtos.Tabela_Origem, Controlador_Relatorio.Controlador_Lista_Produtos.Tabela_Destino)

                                      End Sub)

        End Sub)

    End Sub

    Private Sub Marcar_Desmarcar_Remarcacao()

        For Each Lista_Produtos As View_Prod_Serv_Remarcacao_Precos In _Tela_Pai.Controlador.Controlador_Lista_Produtos.Lista_Produtos

            Lista_Produtos.Remarcar = _Atual

        Next

        ' The flip happens after the loop, so the value just written is the opposite of what the
        ' next click will write.
        _Atual = Not _Atual
    End Sub

    Private Sub Gravar_Lista()

        Dim i_Qtde_Prod_Serv As Integer

        Try

            ' Returns how many items were saved; at zero no dialog is created, so the export chain
            ' never starts and the current rule stays on screen.
            i_Qtde_Prod_Serv = _Controlador.Gravar_Lista_Produtos()

            If i_Qtde_Prod_Serv > 0 Then
                _Dialogo_Precos_Gravados = New Dialogo(Tela_Raiz_Lista_Produtos, Tela_Em_Si_Lista_Produtos, "Remarcar", i_Qtde_Prod_Serv & " itens atualizados.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, , B_Remarca_Proximo)
            End If

        Catch ex As Exception
            ' This dialog has no completion handler in this control, so after a failed save the
            ' current rule stays on screen.
            Dialogo.Exibir(Tela_Raiz_Lista_Produtos, Tela_Em_Si_Lista_Produtos, "Atenção", ex.Message, , , , , , , B_Remarca_Proximo)
        End Try

    End Sub

    Private Sub Gravar_XML()

        Try

            Dim VarCaminho_XML As String = _Tela_Pai.Controlador.Controlador_Configuracoes.CAMINHO_ARQUIVO_XML

            _Controlador.Gravar_XML(VarCaminho_XML)

            ' The file name is the text after the last backslash, so "D:\Exp\precos.xml" gives
            ' "precos.xml", while the message still shows the full configured path.
            Dim VarNome_XML As String() = Split(VarCaminho_XML, "\")
            Dim VarNome_XML_Final As String = VarNome_XML.Last

            Dialogo.Exibir(Tela_Raiz_Lista_Produtos, Tela_Em_Si_Lista_Produtos, "Exportar XML", "O arquivo " & VarNome_XML_Final & " foi gravado na pasta " & _Tela_Pai.Controlador.Controlador_Configuracoes.CAMINHO_ARQUIVO_XML & ".", Tamanho:=Tamanhos_Dialogo_Modal.Media, CallBack_Botao:=Sub() Remarcar_Precos(True), Fechado_Pelo_Usuario:=True)

        Catch ex As Exception
            ' This dialog's completion handler shows the next rule, so a failed export does not
            ' stop the sequence.
            _Dialogo_Erro = New Dialogo(Tela_Raiz_Lista_Produtos, Tela_Em_Si_Lista_Produtos, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, , B_Remarca_Proximo)
            _Ocorreu_Erro = True
        End Try

    End Sub

    Private Sub _Dialogo_Erro_Dialogo_Concluido(Dialogo As S9_Funcoes.Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Erro.Dialogo_Concluido

        Remarcar_Precos(True)
        _Ocorreu_Erro = False

    End Sub

    Private Sub Remarcar_Precos(Proximo As Boolean)

        ' Indice is read below after this call, so when it returns it must point at the rule to
        ' display.
        _Tela_Pai.Controlador.Controlador_Lista_Produtos.Remarcar_Precos(Proximo)

        If B_Remarca_Proximo.IsEnabled Then
            B_Remarca_Proximo.Focus()
        Else
            B_Voltar.Focus()
        End If

        If _Controlador.Lista_Regras.Count > 0 Then

            With _Controlador.Lista_Regras(_Controlador.Indice)
                ' The origin column is hidden when the source and destination tables have the same
                ' name, such as "A" and "A", and is otherwise titled with the source table name.
                Coluna_Origem.Visibility = If(.Nome_Tabela_Origem = .Nome_Tabela_Destino, Visibility.Collapsed, Visibility.Visible)
                Coluna_Origem.Header = .Nome_Tabela_Origem
                Grid_Produtos.UpdateLayout()
            End With

        Else
            ' With no rules left, the control closes itself the same way the back button does.
            B_Voltar_Click()
        End If

    End Sub


#End Region

End Class
