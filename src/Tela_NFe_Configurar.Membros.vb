Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento

Partial Public Class Tela_NFe_Configurar
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The NF-e settings, one page each, with the screens that keep them: the NF-e data of the branches (the branch
    ''' parameters, where each branch's certificate is chosen too), the certificates installed on this computer, the
    ''' export of the XML files to a folder, the issuing type (normal or SVC-AN contingency) and the web-service
    ''' addresses.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Pagina_Dados_NFe.Content = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Filiais, S9_Classe_Dados.Filiais, S9_Classes.Classe_Filial, Tela_Parametros_Filial)(
            "Parâmetros da Filial - Busca", {"Busca_Simples"}, "", "Estilo_Borda_Externa_Cadastro", "Nome", Nothing, Nothing,
            Function() If(Ambiente.Fiscal.Geral.Executando_Fiscal, New Tela_Parametros_Filial_Fiscal, New Tela_Parametros_Filial), False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False)
        Dim Certificados As New S9_Classes.Classe_Certificados
        Pagina_Certificado_Digital.DataContext = Certificados
        Certificados.Buscar_Certificados_Instalados()
        Pagina_Caminhos.Content = New Tela_NFe_Exportar_XML(Identificacao_Documento.NFe)
        Grid_Tipo_Emissao.Children.Add(New Tela_NFe_Contingencia(NFe.NFe_Tipo_Emissao.Normal, Identificacao_Documento.NFe))
        Grid_Tipo_Emissao.Children.Add(New Tela_NFe_Contingencia(NFe.NFe_Tipo_Emissao.SVC_AN, Identificacao_Documento.NFe))
        Pagina_Servico.Content = New Tela_NFe_Webservices(Identificacao_Documento.NFe)
    End Sub

End Class
