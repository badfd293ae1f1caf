' Code-behind for the billing-address and bank-slip part of the client/supplier screen. It reads
' and writes billing data through the parent screen's controller and its current `Linha` record.
' City, state and postal-code lookups all end in an IBGE code check, which switches between a
' warning icon and an OK icon. Values in sections whose labels are pinned are copied out by
' `Guarda_Dados_Persistentes` and written back by `Retorna_Dados_Persistentes`. `Tela_Pai` must be
' assigned before any handler runs, since every handler goes through it.
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes

Public Class UC_Cli_For_Cobranca
    ''' <summary>
    ''' Copies of the pinned slip account, slip message and CNAB message/instructions, kept between
    ''' the save and restore calls.
    ''' </summary>
    Dim Aux_Conta_Boleto As Integer
    Dim Aux_Mensagem_Boleto As String
    Dim Mensagem_CNAB_Pinado As String
    Dim Instrucao1_Pinado As String
    Dim Instrucao2_Pinado As String

    ''' <summary>
    ''' Declared `WithEvents` so the `Handles` clauses follow whichever instance is currently
    ''' assigned; a new one is created per lookup.
    ''' </summary>
    Private WithEvents _UC_CEP As UC_CEP
    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)

    Dim _Tela_Pai As Tela_Cli_For
    Property Tela_Pai As Tela_Cli_For
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Cli_For)
            _Tela_Pai = value
        End Set
    End Property


    ''' <summary>
    ''' Captures only the sections whose label is pinned. `Val` turns the account text into a
    ''' number, e.g. "12a" gives 12 and "" gives 0.
    ''' </summary>
    Public Sub Guarda_Dados_Persistentes()
        'Guarda mudanças do Relatório - Pinado
        If Label_Info_Boleto.Pinado Then
            Aux_Conta_Boleto = Val(Conta_BoletoLaser.Text)
            Aux_Mensagem_Boleto = Mensagem_BoletoLaser.Text
        End If
        If Label_Info_CNAB.Pinado Then
            Mensagem_CNAB_Pinado = Mensagem_CNAB.Text
            Instrucao1_Pinado = Instrucao_Cod.Text
            Instrucao2_Pinado = Instrucao_Cod2.Text
        End If

    End Sub
    ''' <summary>
    ''' Restores the same pinned sections. It expects `Guarda_Dados_Persistentes` to have run first,
    ''' otherwise the fields are still empty or zero.
    ''' </summary>
    Public Sub Retorna_Dados_Persistentes()

        If Label_Info_Boleto.Pinado Then
            Mensagem_BoletoLaser.Text = Aux_Mensagem_Boleto
            ' Setting `Text` from code does not push the value to the source until the binding's
            ' trigger fires, so the source is updated here at once.
            Mensagem_BoletoLaser.GetBindingExpression(TextBox.TextProperty).UpdateSource() 'Atualiza Manualmente o Binding
            ' The account is restored through the detail's key value rather than the text box.
            _Tela_Pai.Controlador_Cli_For.Detalhe_Conta_Bancaria.Valor_Chave = Aux_Conta_Boleto
        End If
        If Label_Info_CNAB.Pinado Then
            ' The CNAB values go straight into the record, and the bound boxes pick them up from
            ' there.
            _Tela_Pai.Controlador_Cli_For.Linha.Mensagem_Boleto = Mensagem_CNAB_Pinado
            _Tela_Pai.Controlador_Cli_For.Linha.Instrucao1 = Instrucao1_Pinado
            _Tela_Pai.Controlador_Cli_For.Linha.Instrucao2 = Instrucao2_Pinado
        End If
    End Sub
    Private Sub Codigo_Pais_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Codigo_Pais_Cobranca.Clicou_Lupa

        _Tela_Pai.Controlador_Cli_For.Detalhe_Pais_Cob.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_em_Si,
                  "Países - Busca", Codigo_Pais_Cobranca, , Codigo_Pais_Cobranca.Text, , , , , , ,
                  New Thickness(200, 70, 200, 70), , False, False, ,
                  , , True, True, True)

    End Sub

    Private Sub Conta_BoletoLaser_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Conta_BoletoLaser.Clicou_Lupa
        _Tela_Pai.Controlador_Cli_For.Detalhe_Conta_Bancaria.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_em_Si,
        "Contas Bancárias - Busca", Conta_BoletoLaser, , Conta_BoletoLaser.Text, , , , , {"Nome", "Código"}, ,
        New Thickness(200, 70, 200, 70), , False, False, ,
        , , True, True, True)
    End Sub
    Private Sub CEP_Clicou_Lupa() Handles CEP_Cobranca.Clicou_Lupa
        ' A fresh instance per click; reassigning the `WithEvents` field moves both handlers below
        ' to it.
        _UC_CEP = New UC_CEP
        _UC_CEP.Exibir_Tela_Cep(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, CEP_Cobranca, CEP_Cobranca.Text)
    End Sub
    Private Sub UC_CEP_Concluiu_Pesquisa(Cep As Logradouros_Detalhe) Handles _UC_CEP.Concluiu_Pesquisa_Cep
        Tela_Pai.Controlador_Cli_For.Linha.CEP_Cob = Cep.Cep
        ' `Left` keeps at most 50 characters, e.g. a 60-character street keeps its first 50;
        ' shorter text is unchanged.
        Tela_Pai.Controlador_Cli_For.Linha.Endereco_Cob = Microsoft.VisualBasic.Left(Cep.Tipo_Endereco, 50)
        Tela_Pai.Controlador_Cli_For.Linha.Bairro_Cob = Cep.Bairro
        Tela_Pai.Controlador_Cli_For.Linha.Cidade_Cob = Cep.Cidade
        ' Runs the city checks before the state is assigned, so the IBGE check is repeated once
        ' `Estado_Cob` is set.
        Cidade_LostFocus()
        Tela_Pai.Controlador_Cli_For.Linha.Estado_Cob = Cep.Estado
        VerificarCodigoIBGE()
    End Sub
    Private Sub _UC_CEP_Fechou_Tela() Handles _UC_CEP.Fechou_Tela
        CEP_Cobranca.Focus()
    End Sub
    Private Sub Adicionar_Conta_Bancaria_Click(sender As Object, e As RoutedEventArgs) Handles Adicionar_Conta_Bancaria.Click

        If Banco_Dados.Base_OffLine Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Não é permitido acessar essa tela no modo offline.", , , False, , Tamanhos_Dialogo_Modal.Dialogo_600x300, , Adicionar_Conta_Bancaria,
                   , , , , True, False)
        Else
            Dim tela As New Tela_Contas_Bancarias
            ' Closing the bank-account screen hides both icons, while saving an account shows the
            ' OK icon.
            AddHandler tela.Fechou_Tela, AddressOf Oculta_Icones_IBGE
            AddHandler tela.Gravou_Conta_Bancaria, AddressOf Exibe_Icone_IBGE_Ok
            tela.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Conta_BoletoLaser, True, Tela_Pai.Tela_Pai.Menu_Pai)
        End If
    End Sub
    ''' <summary>
    ''' Zero width makes the hidden icons take no space in the layout.
    ''' </summary>
    Public Sub Oculta_Icones_IBGE()
        IBGE_Atencao.Width = 0
        IBGE_Atencao.Ocultar()
        IBGE_OK.Width = 0
        IBGE_OK.Ocultar()
    End Sub
    Public Sub Exibe_Icone_IBGE_Ok()

        ' When the billing address is configured as hidden, the OK icon is not shown; the warning
        ' method has no such check.
        If Tela_Pai.Controlador_Cli_For.Configuracao.MOSTRAR_COBRANCA_ENDERECO = False Then Exit Sub

        IBGE_Atencao.Width = 0
        IBGE_Atencao.Ocultar()
        IBGE_Atencao.Visibility = Windows.Visibility.Hidden
        IBGE_OK.Width = 18
        IBGE_OK.Visibility = Windows.Visibility.Visible
        IBGE_OK.Exibir()


    End Sub
    Public Sub Exibe_Icone_IBGE_Atencao()
        IBGE_OK.Width = 0
        IBGE_OK.Ocultar()
        IBGE_OK.Visibility = Windows.Visibility.Hidden
        IBGE_Atencao.Width = 18
        IBGE_Atencao.Exibir()
        IBGE_Atencao.Visibility = Windows.Visibility.Visible
    End Sub
    Private Sub Cidade_Cobranca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cidade_Cobranca.Clicou_Lupa
        ' The city search opens only when `Habilita_Corporate` is set; otherwise the click is
        ' ignored.
        If Not Ambiente.Seguranca.Habilita_Corporate Then Exit Sub

        _Busca_Cidades = New Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                        "Cidades - Busca", Estado_Cobranca, ,
                        Cidade_Cobranca.Text, ,
                        Function(A As Cidades) A.Cidade <> "" Or A.Ordem > 0, {"Cidade", "UF", "Ordem"}, "Cidade", {"Cidade", "Estado"}, {300, 100},
                        New Thickness With {.Top = 50, .Right = 200, .Left = 200, .Bottom = 50},
                                   Cidade_Cobranca)
    End Sub
    Private Sub Cidade_LostFocus() Handles Cidade_Cobranca.LostFocus
        'Força a Verificação da Tela Pai - para garantir que a Cidade Fiscal pode ser diferente da Cobrança
        Tela_Pai.Controlador_Cli_For.Verifica_Cidade_EntCob(True)
        VerificarCodigoIBGE()
    End Sub
    Public Sub VerificarCodigoIBGE()
        ' The controller resolves the code from the current city and state text. A code of 0 means
        ' no match and shows the warning icon.
        Tela_Pai.Controlador_Cli_For.Controlador_Cidade_Cobranca.VerificaCodigoIBGE(Cidade_Cobranca.Text, Estado_Cobranca.Text)
        Dim Cod_Ibge = Tela_Pai.Controlador_Cli_For.Controlador_Cidade_Cobranca.Codigo_Cidade_IBGE
        If Cod_Ibge = 0 Then
            Exibe_Icone_IBGE_Atencao()
        Else
            Exibe_Icone_IBGE_Ok()
        End If
    End Sub
    Private Sub Estado_LostFocus(sender As Object, e As RoutedEventArgs) Handles Estado_Cobranca.LostFocus
        VerificarCodigoIBGE()
    End Sub
    Private Sub _Busca_Cidades_Selecionou_Cidade(Cidade_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        ' Only the first selected city is used. `First` raises an exception on an empty list, so
        ' the search must return at least one item.
        Tela_Pai.Controlador_Cli_For.Linha.Cidade_Cob = Cidade_Selecionada.First.Cidade
        Tela_Pai.Controlador_Cli_For.Linha.Estado_Cob = Cidade_Selecionada.First.UF
        VerificarCodigoIBGE()
    End Sub

End Class
