Imports System.Configuration
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes.Seguranca

''' <summary>
''' The program: reads its settings file, puts the connection and the employee, branch and cash register to work as
''' into Ambiente, and shows the main window (which runs the licence checks before any screen).
''' </summary>
Class Application

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)
        ' The screens' bindings convert numbers, currency and dates in the computer's culture, as their boxes show them
        ' (WPF converts with the target's Language, en-US unless set).
        FrameworkElement.LanguageProperty.OverrideMetadata(GetType(FrameworkElement), New FrameworkPropertyMetadata(Markup.XmlLanguage.GetLanguage(Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)))
        Try
            Ler_Configuracoes()
            Carregar_Usuario_Filial_Caixa()
        Catch ex As Exception
            MessageBox.Show("O sistema não pôde iniciar." & vbNewLine & ex.Message, "Atenção", MessageBoxButton.OK, MessageBoxImage.Warning)
            Shutdown()
            Exit Sub
        End Try

        ' A grid check box that needs a right asks the user's permissions as the screens do.
        JaltaRioDataGridCheckBoxCell.Permissao =
            Function(Tela, Direito) Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, Tela, Classe_Segurancas.Tipo_Funcao.Alterar, Nothing, "", True)

        Dim Janela As New Menu_3_Principal
        MainWindow = Janela
        AddHandler Janela.Closed, Sub() Shutdown()
        Janela.Show()
    End Sub

    ''' <summary>The program's own settings file (the exe's .config, appSettings): connections, files, who and where.</summary>
    Private Sub Ler_Configuracoes()
        Dim Configuracoes = ConfigurationManager.AppSettings
        Ambiente.Banco_Dados.Conexao_Shop9 = If(Configuracoes("Conexao"), "")
        Ambiente.Banco_Dados.Conexao_Shop9_Offline = If(Configuracoes("Conexao_Offline"), "")
        Ambiente.Banco_Dados.Conexao_Shop9_CEP = If(Configuracoes("Conexao_CEP"), "")
        Ambiente.Banco_Dados.Conexao_Shop8 = If(Configuracoes("Conexao_Anterior"), "")
        Ambiente.Banco_Dados.Caminho_ArqID = If(Configuracoes("Caminho_ArqID"), "")
        Ambiente.Banco_Dados.Conexao_PostgreSQL = If(Configuracoes("Conexao_PostgreSQL"), "")
        Ambiente.Login.Empresa_Selecionada.Codigo = If(Configuracoes("Empresa"), "")
        Ambiente.Banco_Dados.Base_OffLine = False
        Ambiente.Sistema.StartUpPath = AppDomain.CurrentDomain.BaseDirectory
        Boolean.TryParse(Configuracoes("Fiscal"), Ambiente.Fiscal.Geral.Executando_Fiscal)
        If String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9) Then
            Throw New ConfigurationErrorsException("Informe a conexão com o banco de dados (Conexao) no arquivo de configurações.")
        End If
    End Sub

    ''' <summary>The employee, branch and cash register named by code in the settings, read from the database.</summary>
    Private Sub Carregar_Usuario_Filial_Caixa()
        Dim Configuracoes = ConfigurationManager.AppSettings
        Dim Cod_Usuario = If(Configuracoes("Usuario"), "")
        Dim Cod_Filial = If(Configuracoes("Filial"), "")
        Dim Cod_Caixa = If(Configuracoes("Caixa"), "")

        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Usuario = Contexto.Set(Of Funcionarios)().FirstOrDefault(Function(F) F.Codigo = Cod_Usuario)
            If Usuario Is Nothing Then Throw New ConfigurationErrorsException("Funcionário de código '" & Cod_Usuario & "' não encontrado.")
            Dim Filial = Contexto.Set(Of Filiais)().FirstOrDefault(Function(F) F.Codigo = Cod_Filial)
            If Filial Is Nothing Then Throw New ConfigurationErrorsException("Filial de código '" & Cod_Filial & "' não encontrada.")
            Dim Ordem_Filial = Filial.Ordem
            Dim Caixa = Contexto.Set(Of Caixas)().FirstOrDefault(Function(C) C.Codigo = Cod_Caixa AndAlso C.Ordem_Filial = Ordem_Filial)
            If Caixa Is Nothing Then Throw New ConfigurationErrorsException("Caixa de código '" & Cod_Caixa & "' não encontrado na filial.")

            Ambiente.Usuario_Atual.Instancia = Usuario
            Ambiente.Filial_Atual.Instancia = Filial
            Ambiente.Caixa_Atual.Ordem = Caixa.Ordem
            Ambiente.Caixa_Atual.Codigo = Caixa.Codigo
            Ambiente.Caixa_Atual.Nome = Caixa.Nome

            ' Either edition works with the branch's latest fiscal parameters, as their screen leaves them when saved.
            Dim Parametros = Contexto.Set(Of Parametros_Fiscal)().Where(Function(P) P.Ordem_Filial = Ordem_Filial).OrderByDescending(Function(P) P.Ordem).FirstOrDefault()
            If Parametros IsNot Nothing Then
                Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal = Parametros.Ordem
                Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro = Parametros.Somente_Cadastro
                Ambiente.Fiscal.Geral.Instancia.Estado = Parametros.Estado
            End If
        End Using
    End Sub

End Class
