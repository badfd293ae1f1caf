' A WPF user control that lists standalone shipments (Envio_Avulso) in a grid and lets the user
' search them by date range, add, edit, remove and print them. A search builds a "where(...)" text
' from the two date fields, validates it, closes it, then passes it with both dates to the parent
' screen's Buscar_Envios_Avulsos. The parent's Controlador holds the list and the working record.
' Edit and New prepare that record before opening the data-entry screen, which receives this
' control and the button to refocus.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Data.Entity
Imports S9_Telas.Tela_Envio_Avulson
Imports JaltaRioControls
Imports S9_Classe_Dados

Public Class UC_Envio_Avulso_Envios_Avulsos

    Property Tela_Pai As Tela_Envio_Avulson

    Async Sub Buscar_Envios_Avulsos()

        Dim Mensagem As String = ""
        Dim Controle As Control = Data_Inicio

        ' Placeholders @0 and @1 bind in order to the two dates passed on the search call. With
        ' both fields filled this gives "where(Data_Envio >= @0 and Data_Envio <= @1". With only
        ' the end date it gives "where(true and Data_Envio <= @1". With neither it gives
        ' "where(true".
        Dim criterio = "where(" & If(Data_Inicio.Text.Trim <> "", "Data_Envio >= @0", "true") &
                       If(Data_Fim.Text.Trim <> "", " and Data_Envio <= @1", "")


        ' Validation sees the text before the closing parenthesis is added, and a False result
        ' stops the search.
        If S9_Classe_Dados.Contexto.Criterio_Valida_Entrada_Geral(Tela_Pai.Tela_Em_Si, criterio) = False Then Exit Sub

        criterio += ")"


        Mensagem = Await Tela_Pai.Buscar_Envios_Avulsos(criterio, Data_Inicio.ObterValorData, Data_Fim.ObterValorData)

        ' An empty message means success and moves focus to the search button. Otherwise a dialog
        ' shows the message and hands focus back to the start-date field.
        Dispatcher.Invoke(Sub()
                              If String.IsNullOrEmpty(Mensagem) Then
                                  B_Buscar.Focus()
                              Else
                                  S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle)
                              End If
                          End Sub)

    End Sub

    Private Sub Exibir_Tela_Dados_Envio_Avulso(Retorno_Foco As Control)
        Dim Tela As New UC_Envio_Avulso_Envios_Avulsos_Dados(Me, Retorno_Foco)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
    End Sub

    Private Sub B_Apagar_Envio_Avulso_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Envio_Avulso.Click
        If Me.DataGrid_Envio_Avulso.SelectedItem Is Nothing Then S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um envio avulso para remover.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Envio_Avulso) : Exit Sub


        Dim Dialogo As New S9_Funcoes.Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                             "Remover", "Deseja realmente remover o envio avulso selecionado?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)

        ' Nothing is removed until the confirmation dialog finishes, and choosing "Não" leaves the
        ' list untouched.
        AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)

                                                  If d.Botao_Selecionado = "Não" Then Exit Sub

                                                  Dim regRemover = DirectCast(Me.DataGrid_Envio_Avulso.SelectedItem, Envio_Avulso)

                                                  ' The record leaves the controller's list and the
                                                  ' list is then written synchronously. The log
                                                  ' message reuses the removed object's recipient and
                                                  ' date.
                                                  Tela_Pai.Controlador.Lista.Remove(regRemover)

                                                  Tela_Pai.Controlador.Gravar_Lista_Sync()

                                                  Dim msg = "Removeu o envio avulso para o destinatário " & regRemover.Destinatario & " na data " & regRemover.Data_Envio

                                                  Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimentos, S9_Classe_Dados.Util.Log.Enum.Telas.MOVIMENTOS_ENVIO_AVULSO, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.REMOÇÃO, msg)



                                              End Sub

    End Sub

    Private Sub B_Editar_Envio_Avulso_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Envio_Avulso.Click

        If Me.DataGrid_Envio_Avulso.SelectedItem Is Nothing Then S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Editar", "Selecione ao menos um envio avulso para editar.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Editar_Envio_Avulso) : Exit Sub

        Dim EnvioSelecionado = DirectCast(Me.DataGrid_Envio_Avulso.SelectedItem, Envio_Avulso)

        ' The selected record is matched in the controller by its Ordem value before the data
        ' screen opens.
        Tela_Pai.Controlador.Acha1(Function(F) F.Ordem = EnvioSelecionado.Ordem,,True)
        Exibir_Tela_Dados_Envio_Avulso(B_Editar_Envio_Avulso)

    End Sub

    Private Sub B_Novo_Envio_Avulso_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo_Envio_Avulso.Click
        ' A new line is created in the controller first, so the data screen opens on it.
        Tela_Pai.Controlador.Nova_Linha()
        Exibir_Tela_Dados_Envio_Avulso(B_Novo_Envio_Avulso)
    End Sub

    Private Sub UC_Envio_Avulso_Saidas_Vendas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only F11 stays handled. Every other key is released so it can reach other handlers.
        e.Handled = True
        Select Case e.Key

            Case Key.F11 : Buscar_Envios_Avulsos()
            Case Else
                e.Handled = False
        End Select

    End Sub


    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        Buscar_Envios_Avulsos()
    End Sub

    Private Sub B_Exportar_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar.Click
        ' The grid's contents are printed or exported under the title "Envio Avulso".
        Me.DataGrid_Envio_Avulso.Imprimir("Envio Avulso")
    End Sub
End Class
