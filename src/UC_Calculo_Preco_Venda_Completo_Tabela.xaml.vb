' A WPF user control that shows the price table for the complete sale-price calculation and lets
' the user apply or discard the proposed prices. The adjust button checks the user's permission,
' commits any pending grid edit and opens a Sim/Não confirmation. When that dialog completes, the
' parent screen's Ajustar_Precos receives the current Altera_Custos value. The cancel button
' leads, after a confirmation, back to the selection step of the parent's slider menu. Every focus
' change inside the control also decides which column-detail panel is shown beneath the grid.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Classes.Classe_Produtos
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Ambiente
Imports JaltaRioControls

Partial Public Class CompleteSalePriceTable
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Must be set before any handler runs, because every button and dialog handler reaches the
    ''' controller, the root windows and the slider menu through it.
    ''' </summary>
    Public Property Tela_Pai As Tela_Calculo_Preco_Venda_Completo

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _Exibindo_Layout_Simples As Boolean = True

    ''' <summary>
    ''' Raises PropertyChanged on each set, even when the value is unchanged, so XAML bindings
    ''' switching between the simple and full layouts stay in step.
    ''' </summary>
    Public Property Exibindo_Layout_Simples As Boolean
        Get
            Return _Exibindo_Layout_Simples
        End Get
        Set(value As Boolean)
            _Exibindo_Layout_Simples = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Exibindo_Layout_Simples"))
        End Set
    End Property

    Private _Altera_Custos As Boolean = True

    ''' <summary>
    ''' Picks which confirmation text the adjust button shows and is passed to Ajustar_Precos to say
    ''' whether product costs are updated along with prices.
    ''' </summary>
    Public Property Altera_Custos As Boolean
        Get
            Return _Altera_Custos
        End Get
        Set(value As Boolean)
            _Altera_Custos = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Altera_Custos"))
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clause below follows whichever dialog is assigned last;
    ''' each click replaces the previous dialog's subscription.
    ''' </summary>
    Private WithEvents _Dialogo_Ajustar As Dialogo

    Private Sub _Dialogo_Ajustar_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Ajustar.Dialogo_Concluido

        ' Only "Não" aborts; any other selected button, such as "Sim", goes on to the adjustment.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        ' Altera_Custos is read when the dialog completes, not when the button was clicked, so a
        ' change in between is honoured.
        Tela_Pai.Ajustar_Precos(Altera_Custos)

    End Sub

    Private Sub B_Ajustar_Precos_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Ajustar_Precos.Click

        ' A failed permission check leaves the grid edit uncommitted and opens no dialog.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Calcula_Preco_Venda_Completo", Classe_Segurancas.Tipo_Funcao.Manipulacao, B_Ajustar_Precos, "", True) Then Exit Sub

        ' Looks up the display name of the original price table chosen in the filter, so the
        ' confirmation text can name it.
        Dim Nome_Tabela = Tela_Pai.Controlador.Lista_Tabelas_Preco.Find(Function(Tabela) Tabela.Ordem = Tela_Pai.Controlador.Controlador_Filtro.Ordem_Tabela_Preco_Original).Nome

        DataGrid_Produtos.CommitEdit() ' quando se clica em um botão a edição da ùltima linha não é concluída.

        ' guarda o foco para que haja o commit da edição do usercontrol e o botão ajustar preços do usercontrol usuário comece desabilitado.
        B_Cancelar.Focus()

        ' The two dialogs differ only in whether the message warns that costs change too; the
        ' default button is "Não" in both, and the answer is handled in
        ' _Dialogo_Ajustar_Dialogo_Concluido.
        If Altera_Custos Then

            _Dialogo_Ajustar = New Dialogo(Tela_Pai.Tela_Raiz,
                                           Tela_Pai.Tela_Em_Si,
                                           "Atenção",
                                           "Este ajuste atualizará o(s) preço(s) na tabela '" & Nome_Tabela & "' e o(s) custo(s) do(s) produto(s), e não poderá ser desfeito. Deseja continuar?",
                                           {"Sim", "Não"},
                                           {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                           Tamanhos_Dialogo_Modal.Médio,
                                           Nothing, B_Ajustar_Precos, False, "", True, False)

        Else

            _Dialogo_Ajustar = New Dialogo(Tela_Pai.Tela_Raiz,
                                           Tela_Pai.Tela_Em_Si,
                                           "Atenção",
                                           "Este ajuste atualizará o(s) preço(s) na tabela '" & Nome_Tabela & "' e não poderá ser desfeito. Deseja continuar?",
                                           {"Sim", "Não"},
                                           {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                           Tamanhos_Dialogo_Modal.Médio,
                                           Nothing, B_Ajustar_Precos, False, "", True, False)

        End If

    End Sub

    Private Sub B_Cancelar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Cancelar.Click

        ' A local dialog is enough here because its completion is wired explicitly with AddHandler
        ' rather than through a WithEvents field.
        Dim D As New Dialogo(Tela_Pai.Tela_Raiz,
                             Tela_Pai.Tela_Em_Si,
                             "Atenção",
                             "Caso existam alterações não confirmadas, as mesmas serão perdidas. Deseja continuar?",
                             {"Sim", "Não"},
                             {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                             Tamanhos_Dialogo_Modal.Médio,
                             Nothing, B_Cancelar, False, "", True, False)


        AddHandler D.Dialogo_Concluido, AddressOf _Dialogo_Cancelar_Click

    End Sub

    ''' <summary>
    ''' Any answer other than "Não" discards the work: the controller fields are cleared and the
    ''' user is sent back to the selections step.
    ''' </summary>
    Private Sub _Dialogo_Cancelar_Click(D As Dialogo, Args As Dialogo_Concluido_EventArgs)

        If D.Botao_Selecionado = "Não" Then Exit Sub

        Tela_Pai.Controlador.Limpar_Campos()

        ' The first slider item is enabled before it is selected, and the table item is disabled
        ' afterwards so this step cannot be reopened until new selections are made.
        CType(Tela_Pai.Slider_Menu.Items(0), JaltaRioSliderItem).IsEnabled = True
        Tela_Pai.Slider_Menu.Seleciona_UserControl(Of UC_Calculo_Preco_Venda_Completo_Selecoes)(Nothing, Nothing)

        CType(Tela_Pai.Slider_Menu.Items(1), JaltaRioSliderItem).IsEnabled = False

    End Sub

    ''' <summary>
    ''' Runs for every GotFocus routed up to this control, not only for grid cells; the sender is
    ''' ignored and OriginalSource identifies what took focus.
    ''' </summary>
    Private Sub DataGrid_SelectedCellsChanged(sender As Object, e As System.Windows.RoutedEventArgs)

        If e.OriginalSource Is Nothing Then Exit Sub

        Dim Celula As JaltaRioDataGridCell = Nothing

        Try

            ' Assigning a non-cell source to the typed variable throws, so focus on buttons or
            ' other controls leaves the panels untouched.
            Celula = e.OriginalSource

        Catch ex As Exception
            Exit Sub
        End Try

        ' Every detail panel and their container are collapsed first, so at most one panel is
        ' visible once the Select Case runs.
        Detalhe_Preco_Custo_Anterior.Visibility = Windows.Visibility.Collapsed
        Detalhe_Preco_Custo_Atual.Visibility = Windows.Visibility.Collapsed

        Grid_Detalhes.Visibility = Windows.Visibility.Collapsed


        Detalhe_Preco_Custo_Anterior_Calculado.Visibility = Windows.Visibility.Collapsed
        Detalhe_Preco_Custo_Atual_Calculado.Visibility = Windows.Visibility.Collapsed

        Detalhe_Lucro_Anterior.Visibility = Windows.Visibility.Collapsed
        Detalhe_Lucro_Anterior_Percentual.Visibility = Windows.Visibility.Collapsed

        Detalhe_Preco_Venda_Anterior.Visibility = Windows.Visibility.Collapsed
        Detalhe_Preco_Venda_Atual.Visibility = Windows.Visibility.Collapsed

        Detalhe_Lucro_Atual.Visibility = Windows.Visibility.Collapsed
        Detalhe_Lucro_Atual_Percentual.Visibility = Windows.Visibility.Collapsed

        Detalhe_Alterar.Visibility = Windows.Visibility.Collapsed

        ' Held as Object so that Tag is read late-bound whatever the concrete column type is.
        Dim Coluna As Object = Celula.Column

        ' Template columns leave all detail panels hidden.
        If TypeOf Coluna Is DataGridTemplateColumn Then Exit Sub

        ' The match is on the column's Tag text; a tag not listed below leaves Grid_Detalhes
        ' collapsed. For example, a Tag of "Coluna_Lucro_Atual" shows only Detalhe_Lucro_Atual
        ' plus the container.
        Select Case Coluna.Tag

            Case "Coluna_Preco_Custo_Anterior"

                Detalhe_Preco_Custo_Anterior.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Preco_Custo_Atual"

                Detalhe_Preco_Custo_Atual.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Preco_Custo_Anterior_Calculado"

                Detalhe_Preco_Custo_Anterior_Calculado.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Preco_Custo_Atual_Calculado"

                Detalhe_Preco_Custo_Atual_Calculado.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Lucro_Anterior"

                Detalhe_Lucro_Anterior.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Lucro_Anterior_Percentual"

                Detalhe_Lucro_Anterior_Percentual.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Preco_Venda_Anterior"

                Detalhe_Preco_Venda_Anterior.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Preco_Venda_Atual"

                Detalhe_Preco_Venda_Atual.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Lucro_Atual"

                Detalhe_Lucro_Atual.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Lucro_Atual_Percentual"

                Detalhe_Lucro_Atual_Percentual.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

            Case "Coluna_Alterar"

                Detalhe_Alterar.Visibility = Windows.Visibility.Visible

                Grid_Detalhes.Visibility = Windows.Visibility.Visible

        End Select

    End Sub

    Private Sub UC_Calculo_Preco_Venda_Completo_Tabela_Loaded() Handles Me.Loaded

        ' GotFocus is a bubbling routed event, so registering it on the whole control catches
        ' focus entering any cell of DataGrid_Produtos.
        Me.AddHandler(System.Windows.UIElement.GotFocusEvent, New System.Windows.RoutedEventHandler(AddressOf DataGrid_SelectedCellsChanged))

    End Sub

    Private Sub Templates_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Templates.SelectionChanged

        ' Index 0 selects the simple layout; any other index, including -1 when nothing is
        ' selected, selects the full one.
        Me.Exibindo_Layout_Simples = Templates.SelectedIndex = 0

    End Sub

End Class
