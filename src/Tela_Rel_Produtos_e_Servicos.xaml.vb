' Runs the print action of the products and services report. Imprimir_Produto and
' After_Imprimir_Produto both set Controlador.Relatorio_Avancado and then call the same handler.
' Under a circular wait screen, Controlador searches, the print is logged and the report opens.
' Validation exceptions mark a control on _UC_Rel_Prod_Serv_Avancado or _UC_Rel_Prod_Serv_Geral.
' Once the wait screen hides, a callback has Slider_Menu select the user control kept in
' _Tab_Index and the control in _Ctrl_Focado, and other exceptions end in a message box.
Imports System.ComponentModel
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

''' <summary>
''' Lógica interna para Tela_Rel_Produtos_e_Servicos.xaml
''' </summary>
Partial Public Class Tela_Rel_Prod_Serv
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    ''' <summary>The plain print: the report without the advanced tab's period.</summary>
    Private Sub Imprimir_Produto()
        ' Set before the call, so the flag is already in place when Pesquisar_Prod_Serv runs
        ' inside the handler. The call returns at the handler's first Await, not when printing
        ' ends.
        Controlador.Relatorio_Avancado = False
        ' btnImprimir is passed as sender and Nothing as the event args; the handler reads
        ' neither.
        _Imprimir_Click_000(btnImprimir, Nothing)
    End Sub

    ''' <summary>The advanced print: the report keeps the advanced tab's period of registration when asked.</summary>
    Private Sub After_Imprimir_Produto()
        ' Same order as the plain print: the flag is set first, and the Async Sub call returns at
        ' its first Await.
        Controlador.Relatorio_Avancado = True
        _Imprimir_Click_000(btnImprimir, Nothing)
    End Sub

    Private Async Sub _Imprimir_Click_000(sender As Object, e As RoutedEventArgs)
        Dim _Tela_Espera As New Espera_Circular
        Dim _Ctrl_Focado As Windows.UIElement = Nothing
        Dim _Tab_Index As Windows.Controls.UserControl = Nothing

        Await Modulo_Animacoes.Exibir_TelaAsync(_Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            ' The order is search, then log, then open, so a failing search writes no log entry
            ' and opens no report.
            Await Controlador.Pesquisar_Prod_Serv()

            Dim _Log As String = "Imprimiu relatório - " & Controlador.Tipo_Relatorio
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Produtos_e_Servicos, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, _Log)
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir

            Controlador.Abrir_Relatorios()

            Await Modulo_Animacoes.Ocultar_TelaAsync(_Tela_Espera)
        Catch ex As Campo_Obrigatorio_Branco
            ' Defaults the focus target to the screen itself, so a Nome_Campo with no case below
            ' still gives the callback a control.
            _Ctrl_Focado = Me
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        _UC_Rel_Prod_Serv_Avancado.Prod_Serv_Dt_Inicial.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Prod_Serv_Avancado.Prod_Serv_Dt_Inicial
                        _Tab_Index = _UC_Rel_Prod_Serv_Avancado

                    Case "Data Final"
                        _UC_Rel_Prod_Serv_Avancado.Prod_Serv_Dt_Final.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Prod_Serv_Avancado.Prod_Serv_Dt_Final
                        _Tab_Index = _UC_Rel_Prod_Serv_Avancado

                    Case "Data Alterado Inicial"
                        _UC_Rel_Prod_Serv_Avancado.Dt_Inicial_Precos.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Prod_Serv_Avancado.Dt_Inicial_Precos
                        _Tab_Index = _UC_Rel_Prod_Serv_Avancado

                    Case "Data Alterado Final"
                        _UC_Rel_Prod_Serv_Avancado.Dt_Final_Precos.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Prod_Serv_Avancado.Dt_Final_Precos
                        _Tab_Index = _UC_Rel_Prod_Serv_Avancado

                    ' The filial and the price table sit on the general tab, so for these two
                    ' _Tab_Index switches to _UC_Rel_Prod_Serv_Geral.
                    Case "Filial Localizacao"
                        _UC_Rel_Prod_Serv_Geral.Filial_Localizacao.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Prod_Serv_Geral.Filial_Localizacao
                        _Tab_Index = _UC_Rel_Prod_Serv_Geral

                    Case "Tabela de Preço"
                        _UC_Rel_Prod_Serv_Geral.cbo_Tabela.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Prod_Serv_Geral.cbo_Tabela
                        _Tab_Index = _UC_Rel_Prod_Serv_Geral
                End Select
            End With
            ' The lambda reads _Tab_Index and _Ctrl_Focado when the callback runs, after the
            ' Select above has set them. _Tab_Index stays Nothing when no case set it.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, CallBack:=Sub() Slider_Menu.Seleciona_UserControl(CObj(_Tab_Index), _Ctrl_Focado))
        Catch ex As Campo_Incorreto
            ' Same default focus as above. This catch never sets _Tab_Index, so it reaches the
            ' callback as Nothing.
            _Ctrl_Focado = Me
            With ex
                Select Case ex.Nome_Campo
                    Case "Data Final"
                        _UC_Rel_Prod_Serv_Avancado.Prod_Serv_Dt_Final.Mensagem_Erro = ex.Message
                        _Ctrl_Focado = _UC_Rel_Prod_Serv_Avancado.Prod_Serv_Dt_Final
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, CallBack:=Sub() Slider_Menu.Seleciona_UserControl(CObj(_Tab_Index), _Ctrl_Focado))
        Catch ex As Campo_Corporate
            With ex
                Select Case ex.Nome_Campo
                    ' An Imprimir name marks Cbo_Adicionais. There is no default here, so an
                    ' unmatched name leaves both targets as Nothing.
                    Case "Imprimir"
                        _Ctrl_Focado = _UC_Rel_Prod_Serv_Geral.Cbo_Adicionais
                        _UC_Rel_Prod_Serv_Geral.Cbo_Adicionais.Mensagem_Erro = ex.Message
                End Select
            End With
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, CallBack:=Sub() Slider_Menu.Seleciona_UserControl(CObj(_Tab_Index), _Ctrl_Focado))
        Catch ex As Exception
            ' Catch clauses are tested in order, so this one must stay last or it would take the
            ' validation types above. Any other error hides the wait screen and shows its
            ' message.
            Modulo_Animacoes.Ocultar_Tela(_Tela_Espera)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
