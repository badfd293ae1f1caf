' Handles the print button of the products-to-buy report. It clears earlier field errors, shows a
' circular wait screen, has the controller search products, hides the wait screen, opens the
' report and writes a log entry named after the report type. Validation exceptions from the search
' carry a field name. The catch blocks map that name to the matching input control, which shows
' the message and gets focus once the wait screen has faded out.
Imports System.Windows
Imports S9_Funcoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Classes
Imports S9_Classe_Dados.Util.Log
Imports JaltaRio_Funcoes

Partial Public Class Tela_Rel_Produtos_Comprar
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private Async Sub Botao_Imprimir(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Limpa_Mensagens_Erro(Me)

        ' Focus target for the error paths; it stays on the print button when an exception's field
        ' name matches none of the cases.
        Dim Ctl As FrameworkElement = btnImprimir

        Try

            ' A new wait screen is created on each click and kept in the field, so the catch
            ' blocks below hide this same instance.
            Tela_Espera = New Espera_Circular

            Await Exibir_TelaAsync(Tela_Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)

            ' An exception thrown here leaves the wait screen visible, which is why every catch
            ' block hides it.
            Await Controlador.Pesquisar_Produtos()

            Await Ocultar_TelaAsync(Tela_Espera, 300, 0, True, False, Nothing)

            ' The report opens only after the hide animation has been awaited, so the wait screen
            ' does not cover it.
            Controlador.Abrir_Relatorio()

            ' The log text is the fixed prefix followed by the readable name of the controller's
            ' report type enum.
            Dim acao As String = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome([Enum]:=Controlador.Tipo_Relatorio)

            Escrever(Modulo:=S9_Classe_Dados.Util.Log.Enum.Modulo.Servicos_Telas, Telas:=S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Rel_Produtos_Comprar, Acao:=S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir_Relatorio, Descricao:=acao)

        Catch ex As Campo_Obrigatorio_Branco

            Select Case ex.Nome_Campo

                Case "Filial"
                    Text_Filial.Mensagem_Erro = ex.Message
                    Ctl = Text_Filial

                Case "Data Inicial Vendas"
                    Dtp_De.Mensagem_Erro = ex.Message
                    Ctl = Dtp_De

                Case "Data Final Vendas"
                    Dtp_Ate.Mensagem_Erro = ex.Message
                    Ctl = Dtp_Ate

                Case "Data Inicial Pedidos"
                    Pedidos_Data_De.Mensagem_Erro = ex.Message
                    Ctl = Pedidos_Data_De

                Case "Data Final Pedidos"
                    Pedidos_Data_Ate.Mensagem_Erro = ex.Message
                    Ctl = Pedidos_Data_Ate

            End Select

            ' Focus moves to the chosen control inside the callback, that is, only after the wait
            ' screen has faded out.
            Ocultar_Tela(Tela_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() Ctl.Focus()), False, Nothing)

        Catch ex As Campo_Incorreto

            Select Case ex.Nome_Campo

                Case "Data Final"
                    Dtp_Ate.Mensagem_Erro = ex.Message
                    Ctl = Dtp_Ate

                Case "Filial Acesso"
                    Ctl = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message

            End Select

            Ocultar_Tela(Tela_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() Ctl.Focus()), False, Nothing)

        Catch ex As Campo_Corporate

            Select Case ex.Nome_Campo

                Case "Novo Código"
                    Ctl = cbo_Trocar
                    cbo_Trocar.Mensagem_Erro = ex.Message

                Case "Tipo_Mostrar"
                    Ctl = cbo_Tipo_Mostrar
                    cbo_Tipo_Mostrar.Mensagem_Erro = ex.Message

                Case "Tipo_Relatorio"
                    Ctl = cbo_Tipo_Rel
                    cbo_Tipo_Rel.Mensagem_Erro = ex.Message

                ' Neither check box gets error text; they only receive focus.
                Case "Codigo Fornec Grade"
                    Ctl = Chk_Imprimir_Codigo_Fornec_Grade

                Case "Mostrar Pedidos"
                    Ctl = Chk_Mostrar_Pedidos_Feitos

            End Select

            Ocultar_Tela(Tela_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() Ctl.Focus()), False, Nothing)

        Catch ex As Exception

            ' Other failures show the exception message, hide the animation and return focus to the
            ' print button.
            Ocultar_Tela(Tela_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub() Ctl.Focus()), False, Nothing)

            MessageBox.Show(ex.Message)

        End Try

    End Sub

End Class
