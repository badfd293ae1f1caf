' Manages the delivery-address section of a customer/supplier screen. Clicking the lookups for
' country, carrier, postal code or city opens search windows over the parent screen. When a search
' completes, its event writes the result into the parent controller's current record. After a
' change to the city or state, VerificarCodigoIBGE asks the delivery-city controller for an IBGE
' code and shows either an OK icon or a warning icon. Tela_Pai must be set before any handler
' runs, because every handler reads it.
Imports System.Windows.Controls.Primitives
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Public Class UC_Cli_For_Entrega

#Region "Declarações"

    ''' <summary>
    ''' Owning screen. It supplies the root and current windows used to host the search overlays,
    ''' and the controller whose Linha record receives the delivery fields.
    ''' </summary>
    Property Tela_Pai As Tela_Cli_For

    Dim _Tela_Espera As Espera_Cinza
    ''' <summary>
    ''' The lookup fields are reassigned on each click, so the Handles clauses follow the newest
    ''' instance's events.
    ''' </summary>
    Private WithEvents _UC_CEP As UC_CEP
    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)
    Private WithEvents _Pesquisa_Transportadora As Tela_Busca_Simples(Of S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)
    Private _Espera_Cinza As New Espera_Cinza

#End Region

#Region "Rotinas"

    Private Sub Codigo_Pais_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Codigo_Pais_Entrega.Clicou_Lupa
        Tela_Pai.Controlador_Cli_For.Detalhe_Pais_Entr.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Países - Busca", Codigo_Pais_Entrega, Nothing, Codigo_Pais_Entrega.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70))
    End Sub

    Private Sub Codigo_Pais_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Codigo_Pais_Entrega.TextChanged

    End Sub

    Private Sub Transportadora_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Transportadora.Clicou_Lupa
        ' A new search window is built on every click, which replaces any earlier instance in the
        ' WithEvents field.
        _Pesquisa_Transportadora = New Tela_Busca_Simples(Of S9DbContext, Frete, Frete_Transportadora_Busca, Classe_Frete_Transportadora, UC_Tela_Transportadora)("Transportadoras - Busca", {"Busca_Simples_Transporte"}, "", "", "Nome", New UC_Frete_Busca_Filtro_Transportadora, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, CType(1, Ambiente.Versao_Shop), New Classe_Frete_Transportadora)
        _Pesquisa_Transportadora.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Frete, Transportadora.Text, New Thickness(30, 25, 30, 25), Transportadora)
    End Sub

    Private Sub Transportadora_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Transportadora.TextChanged

    End Sub

    Private Sub _Pesquisa_Transportadora_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Frete_Transportadora_Busca) Handles _Pesquisa_Transportadora.Terminou_Pesquisa
        ' A cancelled search leaves the stored carrier untouched.
        If Cancelado Then Return
        ' Stores the selected entry's Ordem as the value to save, not the text shown in the box.
        Tela_Pai.Controlador_Cli_For.Detalhe_Transportadora.Valor_Salvar = Entidade_Selecionada.Ordem
    End Sub

    Private Sub CEP_Clicou_Lupa() Handles CEP_Entrega.Clicou_Lupa
        _UC_CEP = New UC_CEP()
        _UC_CEP.Exibir_Tela_Cep(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, CEP_Entrega, CEP_Entrega.Text)
    End Sub

    Private Sub UC_CEP_Concluiu_Pesquisa(Cep As Logradouros_Detalhe) Handles _UC_CEP.Concluiu_Pesquisa_Cep
        Tela_Pai.Controlador_Cli_For.Linha.CEP_Entr = Cep.Cep
        ' Left keeps at most the first 50 characters. A shorter value passes through whole.
        Tela_Pai.Controlador_Cli_For.Linha.Endereco_Entr = Microsoft.VisualBasic.Left(Cep.Tipo_Endereco, 50)
        Tela_Pai.Controlador_Cli_For.Linha.Bairro_Entr = Cep.Bairro
        Tela_Pai.Controlador_Cli_For.Linha.Cidade_Entr = Cep.Cidade
        ' Runs the city check after the city is written but before the state is. The final
        ' VerificarCodigoIBGE call repeats the code check once the state has also been written.
        Cidade_LostFocus()
        Tela_Pai.Controlador_Cli_For.Linha.Estado_Entr = Cep.Estado

        VerificarCodigoIBGE()
    End Sub

    Private Sub _UC_CEP_Fechou_Tela() Handles _UC_CEP.Fechou_Tela
        ' Returns focus to the postal-code box whether or not a result was chosen.
        CEP_Entrega.Focus()
    End Sub

    Public Sub Oculta_Icones_IBGE()
        ' Width goes to 0 together with Ocultar, so a hidden icon takes no layout space.
        IBGE_Atencao.Width = 0
        IBGE_Atencao.Ocultar()
        IBGE_OK.Width = 0
        IBGE_OK.Ocultar()
    End Sub

    Public Sub Exibe_Icone_IBGE_Ok()
        ' The OK icon appears only when MOSTRAR_ENTREGA_ENDERECO is enabled. The warning icon
        ' below has no such check.
        If Not Tela_Pai.Controlador_Cli_For.Configuracao.MOSTRAR_ENTREGA_ENDERECO Then Return
        IBGE_Atencao.Width = 0
        IBGE_Atencao.Ocultar()
        IBGE_Atencao.Visibility = Visibility.Hidden
        IBGE_OK.Width = 18
        IBGE_OK.Visibility = Visibility.Visible
        IBGE_OK.Exibir()
    End Sub

    Public Sub Exibe_Icone_IBGE_Atencao()
        IBGE_OK.Width = 0
        IBGE_OK.Ocultar()
        IBGE_OK.Visibility = Visibility.Hidden
        IBGE_Atencao.Width = 18
        IBGE_Atencao.Exibir()
        IBGE_Atencao.Visibility = Visibility.Visible
    End Sub

    Private Sub Cidade_Entrega_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cidade_Entrega.Clicou_Lupa

        ' Without Habilita_Corporate, clicking the city lookup does nothing.
        If Ambiente.Seguranca.Habilita_Corporate = False Then Return

        ' The filter keeps only cities whose Ordem is above zero and whose name is non-empty.
        ' Because And does not short-circuit, both tests are evaluated.
        _Busca_Cidades = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cidades - Busca", Estado_Entrega, Nothing,
        Cidade_Entrega.Text,
        Nothing,
        Function(A) A.Ordem > 0 And A.Cidade <> "",
                                       {"Cidade", "UF", "Ordem"},
                                       "Cidade",
                                       {"Cidade",
                                       "Estado"},
                                       {300, 100},
                                       New Thickness(200, 50, 200, 50),
                                       Cidade_Entrega,
                                       True,
                                       True)
    End Sub

    Private Sub Cidade_LostFocus() Handles Cidade_Entrega.LostFocus
        ' Lets the controller check the delivery city first, then refreshes the IBGE icon from the
        ' current city and state text.
        Tela_Pai.Controlador_Cli_For.Verifica_Cidade_EntCob(False, True)
        VerificarCodigoIBGE()
    End Sub

    Public Sub VerificarCodigoIBGE()
        Tela_Pai.Controlador_Cli_For.Controlador_Cidade_Entrega.VerificaCodigoIBGE(Cidade_Entrega.Text, Estado_Entrega.Text)
        ' A code of 0 or Nothing means no IBGE code was found, so the warning icon shows. Any
        ' other value, for example 3550308, shows the OK icon.
        Select Case Tela_Pai.Controlador_Cli_For.Controlador_Cidade_Entrega.Codigo_Cidade_IBGE
            Case 0, Nothing
                Exibe_Icone_IBGE_Atencao()
            Case Else
                Exibe_Icone_IBGE_Ok()
        End Select
    End Sub

    Private Sub Estado_LostFocus(sender As Object, e As RoutedEventArgs) Handles Estado_Entrega.LostFocus
        Me.VerificarCodigoIBGE()
    End Sub

    Private Sub _Busca_Cidades_Selecionou_Cidade(Cidade_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        ' Only the first selected city is used. The list must be non-empty, or First throws.
        Tela_Pai.Controlador_Cli_For.Linha.Cidade_Entr = Cidade_Selecionada.First.Cidade
        Tela_Pai.Controlador_Cli_For.Linha.Estado_Entr = Cidade_Selecionada.First.UF
        VerificarCodigoIBGE()
    End Sub

#End Region

End Class
