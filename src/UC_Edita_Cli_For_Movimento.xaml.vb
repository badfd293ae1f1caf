' Provides a client/supplier editing screen that binds to a Classe_Cli_For_Movimento controller
' and its View_Cli_For_Movimento row, on top of the shared UC_Edita_Cli_For base. The constructor
' relaxes several mandatory-field settings and can lock the form read-only. Postal-code and
' city-picker events write address fields into Controlador.Linha, and the city/state pair is then
' checked with the IBGE lookup. The rest of the class supplies the row-specific pieces that the
' base class asks for, such as photo saving, start-up display and the information screen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados.Enumerador
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente

Public Class UC_Edita_Cli_For_Movimento
    Inherits UC_Edita_Cli_For(Of Classe_Cli_For_Movimento, S9_Classe_Dados.View_Cli_For_Movimento)

    Sub New(ByVal Tela_Raiz_Pai As Grid, ByVal Tela_Em_Si_Pai As Grid, Optional ByVal Ordem_Cli_For As Integer = 0, Optional ByVal Controlador_Cli_For As Classe_Cli_For_Movimento = Nothing, Optional ByVal Borda_Fundo_Modulo As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos = S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.BORDA_PRETO, Optional ByVal Somente_Leitura As Boolean = False)
        MyBase.New(Tela_Raiz_Pai, Tela_Em_Si_Pai, Ordem_Cli_For, Controlador_Cli_For, Borda_Fundo_Modulo)

        ' These requirement flags are turned off after MyBase.New, so they override whatever
        ' configuration the base constructor left on the controller.
        Controlador.Configuracao.OBRIGATORIO_RG = False
        Controlador.Configuracao.OBRIGATORIO_CLASSE_CLIENTE = False
        Controlador.Configuracao.OBRIGATORIO_FANTASIA = False
        Controlador.Configuracao.OBRIGATORIO_ENDERECO_ENTREGA = False
        Controlador.Nao_Validar_Permissoes = True

        ' Somente_Leitura is not passed to the base; read-only mode only disables these five
        ' controls, which stops both editing and saving.
        If Somente_Leitura = True Then
            Me.Grid_Campos.IsEnabled = False
            Me.Grid_Foto.IsEnabled = False
            Me.Botoes_Contatos.IsEnabled = False
            Me.Lista_Contatos.IsEnabled = False
            Me.B_Gravar.IsEnabled = False
        End If

    End Sub

    Private Sub UC_CEP_Concluiu_Pesquisa(Cep As Logradouros_Detalhe) Handles _UC_Cep.Concluiu_Pesquisa_Cep
        Me.Controlador.Linha.CEP = Cep.Cep
        ' Keeps at most the first 50 characters of the street text; a 60-character value keeps
        ' characters 1 to 50.
        Me.Controlador.Linha.Endereco = Left(Cep.Tipo_Endereco, 50)
        Me.Controlador.Linha.Bairro = Cep.Bairro
        Me.Controlador.Linha.Cidade = Cep.Cidade
        Me.Controlador.Linha.Estado = Cep.Estado
        Verificar_Codigo_IBGE()
    End Sub

    ''' <summary>
    ''' After the controller stores the image, the header picture is rebuilt from the base64 text
    ''' held in Controlador_Fotos.Linha.Foto rather than from the Imagem argument.
    ''' </summary>
    Protected Overrides Sub Grava_Foto(ByVal Imagem As String)
        Controlador.Gravar_Foto(Imagem)

        Dim bt As Byte() = Convert.FromBase64String(Controlador.Controlador_Fotos.Linha.Foto)
        Dim myImage As Object = New System.Windows.Media.ImageSourceConverter().ConvertFrom(bt)
        Me.Foto_Cabecalho.Imagem = myImage

        ' Hidden keeps the placeholder's layout space while the real photo shows.
        Me.Foto_Padrao.Visibility = Visibility.Hidden
    End Sub


    Protected Overrides Sub Carrega_Informacoes_Inicializacao(ByVal Controlador As Classe_Cli_For_Movimento)

        Titulo_Cabecalho.Text = Ler_Nome(Ler_Item(Of S9_Ambiente.Enumerador.Tipos_Cliente, String)(Controlador.Linha.Tipo, False))

        ' Contacts and the country detail are loaded before the person/company fields are shown.
        Controlador.Acha_Contatos(True)
        Controlador.Carrega_Detalhe_Paises()

        ' A code matching neither FISICA nor JURIDICA changes no visibility here.
        Select Case Controlador.Linha.Fisica_Juridica
            Case Ler_Codigo(S9_Ambiente.Enumerador.Fisica_Juridica_Cliente.FISICA)
                Label_CPF.Visibility = Windows.Visibility.Visible
                CPF.Visibility = Windows.Visibility.Visible
            Case Ler_Codigo(S9_Ambiente.Enumerador.Fisica_Juridica_Cliente.JURIDICA)
                Label_CNPJ.Visibility = Windows.Visibility.Visible
                CNPJ.Visibility = Windows.Visibility.Visible
        End Select

    End Sub

    Private Sub _Busca_Cidades_Selecionou_Cidade(Cidade_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        ' Only the first selected city is used; First throws if the list is empty.
        Controlador.Linha.Cidade = Cidade_Selecionada.First.Cidade
        Controlador.Linha.Estado = Cidade_Selecionada.First.UF
        Me.Controlador.Controlador_Cidade_Cadastrais.VerificaCodigoIBGE(Me.Controlador.Linha.Cidade, Me.Controlador.Linha.Estado)
    End Sub

    Public Overrides Sub Verificar_Codigo_IBGE()
        Me.Controlador.Controlador_Cidade_Cadastrais.VerificaCodigoIBGE(Me.Controlador.Linha.Cidade, Me.Controlador.Linha.Estado)

        ' A code of zero (or Nothing) shows the warning indicator and anything else shows the OK
        ' one, so the two flags always end up opposite.
        Select Case Me.Controlador.Controlador_Cidade_Cadastrais.Codigo_Cidade_IBGE
            Case 0, Nothing
                Me.Exibe_IBGE_Atencao = True
                Me.Exibe_IBGE_OK = False
            Case Else
                Me.Exibe_IBGE_Atencao = False
                Me.Exibe_IBGE_OK = True
        End Select
    End Sub

    Public Overrides Sub Gravar_Linha()
        Me.Controlador.Gravar_Linha()
    End Sub

    Public Overrides Function Retorna_Detalhe_Paises() As Detalhes_Sub_Tabela(Of S9_Classe_Dados.Paises, S9_Classe_Dados.View_Cli_For_Movimento)
        Retorna_Detalhe_Paises = Me.Controlador.Detalhe_Paises
    End Function

    Protected Overrides Sub Exibir_Tela_Informacoes()
        Dim Tela As New Tela_Informacoes(Me.Controlador.Linha.Ordem, Me.B_Informacoes, Me._Borda_Fundo)
        ' The information screen is hosted in the _Tela_Raiz_Pai grid.
        Exibir_Tela(Tela, _Tela_Raiz_Pai, Tela_Em_Si, True, 300, -1, False, Nothing, New Thickness(0))
    End Sub

    Protected Overrides Function Obter_Ordem_Linha_Atual() As Long
        Return Me.Controlador.Linha.Ordem
    End Function
End Class
