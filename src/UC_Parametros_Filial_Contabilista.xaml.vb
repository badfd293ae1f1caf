' Edits the accountant section of a branch's parameters: address, CEP, phone and fax, with values
' held in the parent screen's controller row (Tela_Pai.Controlador.Linha). When the city or state
' field loses focus, or a CEP search completes, the control asks the accountant-city controller
' for IBGE codes. It then writes the codes into the row or blanks them, and shows an OK or a
' warning icon. The CEP magnifier buttons open UC_CEP searches whose events fill the row and give
' focus back. Tela_Pai must be assigned before any handler runs, since each one reaches the row
' through it.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Recursos
Imports System.Linq.Expressions
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados
Public Class UC_Parametros_Filial_Contabilista

#Region " Atributos e Auto-Implementadas "

    ''' <summary>
    ''' Parent screen that supplies the controller row, the root window and the host window used by
    ''' the searches and lookups below.
    ''' </summary>
    Public Property Tela_Pai As Tela_Parametros_Filial

    ''' <summary>
    ''' A new UC_CEP is created on each magnifier click; WithEvents moves the handlers to that
    ''' newest instance.
    ''' </summary>
    Private WithEvents _UC_Cep As UC_CEP

    Private WithEvents _UC_Cep_Caixa_Postal As UC_CEP

    ''' <summary>
    ''' Kept between clicks so a second click does not open another help popup while one is still
    ''' open.
    ''' </summary>
    Private dch As Ajuda_Codigo_Assinante

#End Region

#Region " Metodos "

    ''' <summary>
    ''' Width and margin are zeroed as well as hidden, so neither icon leaves a gap in the layout.
    ''' </summary>
    Sub Oculta_Icones_IBGE()
        Me.IBGE_Atencao.Width = 0
        Me.IBGE_Atencao.Ocultar(200)
        Me.IBGE_Atencao.Margin = New Thickness(0)
        Me.IBGE_OK.Width = 0
        Me.IBGE_OK.Margin = New Thickness(0)
        Me.IBGE_OK.Ocultar(200)
    End Sub

    ''' <summary>
    ''' Mirrors Exibe_Icone_IBGE_Atencao: width 18 and left margin 3 make room for the visible icon,
    ''' and the other icon is collapsed.
    ''' </summary>
    Sub Exibe_Icone_IBGE_Ok()
        Me.IBGE_Atencao.Width = 0
        Me.IBGE_Atencao.Ocultar(200)
        Me.IBGE_Atencao.Margin = New Thickness(0)
        Me.IBGE_Atencao.Visibility = Windows.Visibility.Collapsed
        Me.IBGE_OK.Width = 18
        Me.IBGE_OK.Visibility = Windows.Visibility.Visible
        Me.IBGE_OK.Exibir(200)
        Me.IBGE_OK.Margin = New Thickness(3, 0, 0, 0)
    End Sub

    Sub Exibe_Icone_IBGE_Atencao()
        Me.IBGE_OK.Width = 0
        Me.IBGE_OK.Ocultar(200)
        Me.IBGE_OK.Margin = New Thickness(0)
        Me.IBGE_OK.Visibility = Windows.Visibility.Collapsed
        Me.IBGE_Atencao.Width = 18
        Me.IBGE_Atencao.Exibir(200)
        Me.IBGE_Atencao.Visibility = Windows.Visibility.Visible
        Me.IBGE_Atencao.Margin = New Thickness(3, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' The lookup uses the typed city text and the state combo text, and reads its results back
    ''' from the controller's Codigo_Cidade_IBGE and Codigo_Estado_IBGE.
    ''' </summary>
    Sub VerificarCodigoIBGE()
        Me.Tela_Pai.Controlador.Controlador_Cidade_Contabilista.VerificaCodigoIBGE(Me.TextBox_Cidade.Text, Me.ComboBox_Estado.Text)
        Dim Codigo_IBGE As String = Me.Tela_Pai.Controlador.Controlador_Cidade_Contabilista.Codigo_Cidade_IBGE
        ' A zero or absent code means the city was not found, so both IBGE fields are blanked and
        ' a previous city's codes do not remain.
        If Codigo_IBGE = 0 Or Codigo_IBGE Is Nothing Then
            Exibe_Icone_IBGE_Atencao()
            Me.Tela_Pai.Controlador.Linha.Contabilista_Cod_IBGE_Cidade = ""
            Me.Tela_Pai.Controlador.Linha.Contabilista_Cod_IBGE_UF = ""
        Else
            Exibe_Icone_IBGE_Ok()
            Me.Tela_Pai.Controlador.Linha.Contabilista_Cod_IBGE_Cidade = Me.Tela_Pai.Controlador.Controlador_Cidade_Contabilista.Codigo_Cidade_IBGE
            Me.Tela_Pai.Controlador.Linha.Contabilista_Cod_IBGE_UF = Me.Tela_Pai.Controlador.Controlador_Cidade_Contabilista.Codigo_Estado_IBGE
        End If
    End Sub

    ''' <summary>
    ''' Down arrow opens the city search only when the corporate security flag and the branch option
    ''' Busca_Cidade_SetaBaixo are both on; the filter keeps cities with Ordem above 0 and a
    ''' non-empty name.
    ''' </summary>
    Private Sub TextBox_Cidade_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles TextBox_Cidade.PreviewKeyDown
        If Ambiente.Seguranca.Habilita_Corporate Then
            If e.Key = Key.Down Then
                If Ambiente.Filial_Atual.Instancia.Busca_Cidade_SetaBaixo Then
                    Tela_Pai.Busca_Cidades_Contabilista = New Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cidades - Busca", Me.ComboBox_Estado, , Me.TextBox_Cidade.Text, , Function(A) A.Ordem > 0 And A.Cidade <> "", {"Cidade", "UF", "Ordem"}, "Cidade", {"Cidade", "Estado"}, {300, 100}, New Thickness(200, 50, 200, 50), Me.TextBox_Cidade, , , , , , , True, True, True)
                End If
            End If
        End If
    End Sub

    Private Sub TextBox_Cidade_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles TextBox_Cidade.LostFocus
        ' Only "exterior" in any casing is changed, for example "Exterior" becomes "EXTERIOR",
        ' before the IBGE check.
        If Me.TextBox_Cidade.Text.ToLower = "exterior" Then
            Me.TextBox_Cidade.Text = Me.TextBox_Cidade.Text.ToUpper
        End If
        VerificarCodigoIBGE()
    End Sub

    Private Sub Estado_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ComboBox_Estado.LostFocus
        VerificarCodigoIBGE()
    End Sub

    Private Sub ComboBox_Estado_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_Estado.SelectionChanged
        ' Tests the row's UF against the stored code of the Exterior state, not the combo text;
        ' for foreign addresses the IBGE validation grid is hidden.
        If Me.Tela_Pai.Controlador.Linha.Contabilista_UF = Ex_Enumeradores.Ler_Codigo([Enum]:=Enumerador.Estados.Exterior) Then
            Me.Grid_Validacao_IBGE.Visibility = Windows.Visibility.Collapsed
        Else
            Me.Grid_Validacao_IBGE.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub CEP_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles CEP.Clicou_Lupa
        _UC_Cep = New UC_CEP()
        _UC_Cep.Exibir_Tela_Cep(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Me.CEP, Me.CEP.Text)
    End Sub

    Private Sub CEP_Caixa_Postal_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles CEP_Caixa_Postal.Clicou_Lupa
        _UC_Cep_Caixa_Postal = New UC_CEP()
        _UC_Cep_Caixa_Postal.Exibir_Tela_Cep(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, Me.CEP_Caixa_Postal, Me.CEP_Caixa_Postal.Text)
    End Sub

    ''' <summary>
    ''' Fills the address fields from the chosen result, casting to Logradouros for district, city
    ''' and CEP, then checks IBGE again because city and state may have changed.
    ''' </summary>
    Private Sub _UC_Cep_Concluiu_Pesquisa_Cep(ByVal Cep As Logradouros_Detalhe) Handles _UC_Cep.Concluiu_Pesquisa_Cep
        Me.Tela_Pai.Controlador.Linha.Contabilista_Endereco = Cep.Tipo_Endereco
        Me.Tela_Pai.Controlador.Linha.Contabilista_Bairro = CType(Cep, Logradouros).Bairro
        Me.Tela_Pai.Controlador.Linha.Contabilista_UF = Cep.Estado
        Me.Tela_Pai.Controlador.Linha.Contabilista_Cidade = CType(Cep, Logradouros).Cidade
        Me.Tela_Pai.Controlador.Linha.Contabilista_CEP = CType(Cep, Logradouros).Cep
        VerificarCodigoIBGE()
    End Sub

    ''' <summary>
    ''' Only the CEP is taken for the P.O. box; the street address is left as it is.
    ''' </summary>
    Private Sub _UC_Cep_Caixa_Postal_Concluiu_Pesquisa_Cep(ByVal Cep As Logradouros_Detalhe) Handles _UC_Cep_Caixa_Postal.Concluiu_Pesquisa_Cep
        Me.Tela_Pai.Controlador.Linha.Contabilista_CEP_Caixa_Postal = CType(Cep, Logradouros).Cep
    End Sub

    ''' <summary>
    ''' Gives focus back to the field whose magnifier opened the search.
    ''' </summary>
    Private Sub _UC_Cep_Fechou_Tela() Handles _UC_Cep.Fechou_Tela
        Me.CEP.Focus()
    End Sub

    Private Sub _UC_Cep_Caixa_Postal_Fechou_Tela() Handles _UC_Cep_Caixa_Postal.Fechou_Tela
        Me.CEP_Caixa_Postal.Focus()
    End Sub

    ''' <summary>
    ''' An empty result from Verifica_Tecla_Integer marks the typed text as rejected, and setting
    ''' Handled drops it before it reaches the box.
    ''' </summary>
    Private Sub Telefone_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles TextBox_Telefone.PreviewTextInput
        If Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same digit-only filter as the phone field.
    ''' </summary>
    Private Sub Fax_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles TextBox_Fax.PreviewTextInput
        If Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub

    Private Sub B_Ajuda_Codigo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Ajuda_Codigo.Click
        ' Se ainda não houver uma tela de ajuda de códigos ou já existir uma, mas estiver fechada.
        If dch Is Nothing OrElse dch.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            Me.dch = New Ajuda_Codigo_Assinante
            ' Anchored to the help button that opened it.
            dch.Mostrar(Me, Me.B_Ajuda_Codigo)
        End If
    End Sub

#End Region

End Class
