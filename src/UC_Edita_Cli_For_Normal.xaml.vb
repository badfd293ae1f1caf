' Provides the client/supplier editing screen for a plain Classe_Cli_For controller and its
' Cli_For row, built on the generic UC_Edita_Cli_For base. Address data from the postal-code
' search or the city picker is copied into Controlador.Linha, and the city/state pair is then
' checked against the IBGE code lookup to set the warning or OK indicator. The overrides give the
' base class its photo handling, start-up header and CPF/CNPJ display, row saving, and access to
' the country detail table and the current row's Ordem.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports S9_Utilitarios_Dados.Carregar_Imagem
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Ambiente

Public Class UC_Edita_Cli_For_Normal
    Inherits UC_Edita_Cli_For(Of Classe_Cli_For, S9_Classe_Dados.Cli_For)

    Sub New(ByVal Tela_Raiz_Pai As Grid, ByVal Tela_Em_Si_Pai As Grid, Optional ByVal Ordem_Cli_For As Integer = 0, Optional ByVal Controlador_Cli_For As Classe_Cli_For = Nothing, Optional ByVal Borda_Fundo_Modulo As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos = S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.BORDA_PRETO)
        MyBase.New(Tela_Raiz_Pai, Tela_Em_Si_Pai, Ordem_Cli_For, Controlador_Cli_For, Borda_Fundo_Modulo)
        ' Set after MyBase.New, so the controller built or passed to the base skips permission
        ' checks while this screen edits it.
        Controlador.Nao_Validar_Permissoes = True
    End Sub

    Public Overrides Function Retorna_Detalhe_Paises() As Detalhes_Sub_Tabela(Of Paises, S9_Classe_Dados.Cli_For)

        ' Returns the value by assigning to the function name, handing the base the controller's
        ' own country detail table.
        Retorna_Detalhe_Paises = Me.Controlador.Detalhe_Paises
    End Function

    Private Sub UC_CEP_Concluiu_Pesquisa(Cep As Logradouros_Detalhe) Handles _UC_Cep.Concluiu_Pesquisa_Cep
        Me.Controlador.Linha.CEP = Cep.Cep
        ' Left caps the street text at 50 characters; shorter text is kept whole.
        Me.Controlador.Linha.Endereco = Left(Cep.Tipo_Endereco, 50)
        Me.Controlador.Linha.Bairro = Cep.Bairro
        Me.Controlador.Linha.Cidade = Cep.Cidade
        Me.Controlador.Linha.Estado = Cep.Estado
        Verificar_Codigo_IBGE()
    End Sub

    Protected Overrides Sub Grava_Foto(ByVal Imagem As String)
        Controlador.Gravar_Foto(Imagem)

        ' The image is read back from the photo controller's row after Gravar_Foto, so the header
        ' shows the stored base64 content.
        Dim bt As Byte() = Convert.FromBase64String(Controlador.Controlador_Fotos.Linha.Foto)
        Dim myImage As Object = New System.Windows.Media.ImageSourceConverter().ConvertFrom(bt)
        Me.Foto_Cabecalho.Imagem = myImage

        Me.Foto_Padrao.Visibility = Visibility.Hidden
    End Sub


    Protected Overrides Sub Carrega_Informacoes_Inicializacao(ByVal Controlador As Classe_Cli_For)

        Titulo_Cabecalho.Text = Ler_Nome(Ler_Item(Of S9_Ambiente.Enumerador.Tipos_Cliente, String)(Controlador.Linha.Tipo, False))

        ' Only a FISICA code reveals the CPF pair and only a JURIDICA code reveals the CNPJ pair;
        ' any other value leaves both unchanged.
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
        ' First throws on an empty selection; extra selected cities are ignored.
        Controlador.Linha.Cidade = Cidade_Selecionada.First.Cidade
        Controlador.Linha.Estado = Cidade_Selecionada.First.UF
        ' The exibe flags are not updated here, unlike in Verificar_Codigo_IBGE.
        Me.Controlador.Controlador_Cidade_Cadastrais.VerificaCodigoIBGE(Me.Controlador.Linha.Cidade, Me.Controlador.Linha.Estado)
    End Sub

    Public Overrides Sub Verificar_Codigo_IBGE()
        Me.Controlador.Controlador_Cidade_Cadastrais.VerificaCodigoIBGE(Me.Controlador.Linha.Cidade, Me.Controlador.Linha.Estado)

        ' For example, a code of 0 sets Exibe_IBGE_Atencao True and Exibe_IBGE_OK False, and a
        ' non-zero code does the reverse.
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

    Protected Overrides Sub Exibir_Tela_Informacoes()
        Dim Tela As New Tela_Informacoes(Me.Controlador.Linha.Ordem, Me.B_Informacoes, Me._Borda_Fundo)
        ' Unlike the movement variant, this screen is hosted in Tela_Raiz.
        Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, -1, False, Nothing, New Thickness(0))
    End Sub

    Protected Overrides Function Obter_Ordem_Linha_Atual() As Long
        ' The row's Ordem is returned as Long, matching the base signature.
        Return Me.Controlador.Linha.Ordem
    End Function
End Class
