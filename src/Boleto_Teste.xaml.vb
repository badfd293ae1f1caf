''' <summary>
''' Window that builds one sample boleto when constructed and lets two buttons open it in two print
''' layouts. The constructor creates the controller, makes it the DataContext, then runs
''' GerarBoletoTeste. GerarBoletoTeste selects the bank, fills beneficiary, document and payer data
''' (partly through IncluirInfo), computes the barcode and appends the boleto to the controller.
''' Both open methods pass the controller's Lista_Boletos to Relatorio.Abrir with a different layout
''' object, so each click prints whatever that list holds at that moment.
''' </summary>
Public Class Boleto_Teste
    ''' <summary>
    ''' One controller per window, created in the constructor and never reassigned; the bindings,
    ''' the sample data and both report methods all use this instance.
    ''' </summary>
    Dim _Controlador As JaltaRio_Boletos.Classe_Gerar_Boletos

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador = New JaltaRio_Boletos.Classe_Gerar_Boletos
        ' The view binds to the same instance that GerarBoletoTeste fills on the next step.
        Me.DataContext = _Controlador

        ' Runs during construction, so a boleto has been added before either button can be
        ' clicked.
        GerarBoletoTeste()
    End Sub

    Private Sub B_Boletos_Click(sender As Object, e As RoutedEventArgs) Handles B_Boletos.Click
        Abrir_Boleto_Laser()
    End Sub

    Private Sub B_Carnes_Click(sender As Object, e As RoutedEventArgs) Handles B_Carnes.Click
        Abrir_Carne_Laser()
    End Sub

    Public Sub Abrir_Boleto_Laser()
        Dim NovoBoleto As S9_Classes.Boleto_Laser = New S9_Classes.Boleto_Laser()
        ' Every boleto added so far is passed, not just the last one; only the layout object
        ' differs from Abrir_Carne_Laser.
        S9_Classes.Relatorio.Abrir(_Controlador.Lista_Boletos, NovoBoleto, False, S9_Classes.Classe_Configuracao_Impressoras.Impressoes.Padrao, Nothing, "Shop Control 9", False)
    End Sub

    Public Sub Abrir_Carne_Laser()
        Dim NovoCarne As S9_Classes.Carne_Laser = New S9_Classes.Carne_Laser()
        ' Same list and same fixed arguments as Abrir_Boleto_Laser, rendered with the carne
        ' layout.
        S9_Classes.Relatorio.Abrir(_Controlador.Lista_Boletos, NovoCarne, False, S9_Classes.Classe_Configuracao_Impressoras.Impressoes.Padrao, Nothing, "Shop Control 9", False)
    End Sub

    Private Sub GerarBoletoTeste()
        ' The bank is chosen first, before any beneficiary or document field is set.
        _Controlador.Banco_Selecionado = JaltaRio_Boletos.Bancos.Santander
        _Controlador.Boleto.Beneficiario_Info.Banco_Tipo = 102
        _Controlador.Boleto.Beneficiario_Info.Carteira = "102"
        _Controlador.Boleto.Beneficiario_Info.Agencia = "2313"
        _Controlador.Boleto.Beneficiario_Info.Conta = "0015040"
        _Controlador.Boleto.Beneficiario_Info.Codigo = "275733"
        _Controlador.Boleto.Boleto_Info.Valor_Documento = 45.5D
        _Controlador.Boleto.Boleto_Info.Nosso_Numero = "725"
        _Controlador.Boleto.Boleto_Info.Data_Vencimento = "09/05/2014"
        ' The remaining descriptive fields are filled here so they are set by the time the barcode
        ' is computed and the boleto is added.
        IncluirInfo()
        ' The barcode is computed from the data set above and must come before Adicionar_Boleto,
        ' which appends the boleto to Lista_Boletos.
        _Controlador.Boleto.Calcular_Codigo_de_Barras()
        _Controlador.Adicionar_Boleto()
    End Sub

    Private Sub IncluirInfo()
        _Controlador.Boleto.Beneficiario_Info.Nome = "Nome do Cedente"
        _Controlador.Boleto.Beneficiario_Info.CIP_Valor = "9999"
        _Controlador.Boleto.Beneficiario_Info.CIP_Exibir = False

        _Controlador.Boleto.Boleto_Info.Quantidade = 1
        _Controlador.Boleto.Boleto_Info.Numero_Documento = "123456789"
        _Controlador.Boleto.Boleto_Info.Data_Documento = "09/10/2013"
        ' vbCrLf splits the text into two printed lines; Instrucoes below uses the same
        ' convention.
        _Controlador.Boleto.Boleto_Info.Demonstrativo = "Primeira Linha do Demonstrativo." + vbCrLf + "Segunda linha ..... "
        _Controlador.Boleto.Boleto_Info.Instrucoes = "Primeira Linha das Instruções." + vbCrLf + "Segunda linha ..... "
        _Controlador.Boleto.Boleto_Info.Valor_Acrescimo = 0D
        _Controlador.Boleto.Boleto_Info.Valor_Desconto = 0D
        _Controlador.Boleto.Boleto_Info.Valor_Mora_Multa = 0D
        _Controlador.Boleto.Boleto_Info.Valor_Outras = 0D
        _Controlador.Boleto.Boleto_Info.Valor_Cobrado = 0D
        ' Installment 1 of 99.
        _Controlador.Boleto.Boleto_Info.Parcela_Numero = 1
        _Controlador.Boleto.Boleto_Info.Parcela_Total = 99

        _Controlador.Boleto.Pagador_Info.Bairro = "Bairro Exemplo"
        _Controlador.Boleto.Pagador_Info.Cep = "01000-000"
        _Controlador.Boleto.Pagador_Info.Cidade = "Curitiba"
        _Controlador.Boleto.Pagador_Info.Documento = "000.000.001-91"
        _Controlador.Boleto.Pagador_Info.Endereco_Logradouro = "Rua Exemplo, 100."
        _Controlador.Boleto.Pagador_Info.Nome = "Empresa Modelo Ltda"
        _Controlador.Boleto.Pagador_Info.UF = "PR"
        _Controlador.Boleto.Pagador_Info.Avalista = "Carlos Modelo"

        _Controlador.Boleto.Beneficiario_Info.Bairro = "Centro Exemplo"
        _Controlador.Boleto.Beneficiario_Info.Cep = "02000-000"
        _Controlador.Boleto.Beneficiario_Info.Cidade = "Curitiba"
        _Controlador.Boleto.Beneficiario_Info.Documento = "00.000.000/0001-91"
        _Controlador.Boleto.Beneficiario_Info.Endereco_Logradouro = "Avenida Modelo, 200."
        _Controlador.Boleto.Beneficiario_Info.UF = "PR"
    End Sub

    Private Sub B_Teste_Click(sender As Object, e As RoutedEventArgs) Handles B_Teste.Click
    End Sub
End Class
