Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The credit form of one customer (screen Tela_Rel_Cli_For_Credito, opened from the register's credit panel):
''' its identification, address, phones and credit limit, under the texts the user keeps for the form
''' (Configuracao_Campos), with the date and a line for the signature. Pesquisar_Credito reads the customer and
''' raises Pesquisa_Concluida; Abrir_Relatorio_Credito_Cliente prints it.
''' </summary>
Public Class Classe_Cli_For_Credito_Relatorio

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>The customer whose form is printed.</summary>
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The texts of the form, kept per user and branch.</summary>
    Public ReadOnly Property Configuracao_Campos As New Campos_Relatorio

    ''' <summary>The customer read (one line).</summary>
    Public Property Linhas As New List(Of Cli_For)

    Public Class Campos_Relatorio
        Public ReadOnly Property Configuracoes As New Configuracoes_Relatorio
    End Class

    ''' <summary>The stored texts of the credit form (screen "Rel_Cli_For_Credito" of the settings).</summary>
    Public Class Configuracoes_Relatorio
        Inherits Classe_Configuracoes_Filtros

        Public Sub New()
            MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, "Rel_Cli_For_Credito", "", True)
        End Sub

        Public Property Texto_1 As String
            Get
                Return CStr(If(Valor_Campo("TEXTO_1", ""), ""))
            End Get
            Set(value As String)
                Valor_Campo("TEXTO_1") = value
            End Set
        End Property

        Public Property Texto_2 As String
            Get
                Return CStr(If(Valor_Campo("TEXTO_2", ""), ""))
            End Get
            Set(value As String)
                Valor_Campo("TEXTO_2") = value
            End Set
        End Property

        Public Property Texto_3 As String
            Get
                Return CStr(If(Valor_Campo("TEXTO_3", ""), ""))
            End Get
            Set(value As String)
                Valor_Campo("TEXTO_3") = value
            End Set
        End Property

        Public Property Texto_4 As String
            Get
                Return CStr(If(Valor_Campo("TEXTO_4", ""), ""))
            End Get
            Set(value As String)
                Valor_Campo("TEXTO_4") = value
            End Set
        End Property

        Public Property Texto_5 As String
            Get
                Return CStr(If(Valor_Campo("TEXTO_5", ""), ""))
            End Get
            Set(value As String)
                Valor_Campo("TEXTO_5") = value
            End Set
        End Property

        Public Function Textos() As String()
            Return {Texto_1, Texto_2, Texto_3, Texto_4, Texto_5}
        End Function

        ''' <summary>Writes the texts (Validar is kept for the callers; nothing here needs checking).</summary>
        Public Sub Salvar_Configuracoes(Validar As Boolean)
            Gravar_Lista_Sync()
        End Sub
    End Class

    ''' <summary>Reads the customer chosen; Pesquisa_Concluida tells the end (or the error).</summary>
    Public Sub Pesquisar_Credito()
        Dim Erro As Exception = Nothing
        Try
            Dim Ordem = CInt(Val(If(Detalhe_Cli_For.Valor_Salvar, 0)))
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Linhas = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) C.Ordem = Ordem).ToList()
            End Using
            If Linhas.Count = 0 Then Erro = New InvalidOperationException("Cliente não encontrado.")
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the credit form of the customer read.</summary>
    Public Sub Abrir_Relatorio_Credito_Cliente()
        Dim Config = Configuracao_Campos.Configuracoes
        Dim Layout As New Modelo_Relatorio("Ficha de Crédito")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Nome").Coluna("CPF", "CPF").Coluna("CNPJ", "CNPJ").
            Coluna("Endereco", "Endereço").Coluna("Numero", "Número").Coluna("Bairro", "Bairro").Coluna("Cidade", "Cidade").
            Coluna("Estado", "UF").Coluna("CEP", "CEP").Coluna("Fone_1", "Telefone").Coluna("Fone_2", "Telefone 2").
            Coluna("Limite_Credito", "Limite de crédito", "N2").Coluna("Limite_Credito_Validade", "Validade do limite", "dd/MM/yyyy")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        For Each Texto In Config.Textos().Where(Function(T) Not String.IsNullOrWhiteSpace(T))
            Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Texto})
        Next
        Layout.Cabecalho.Add(New Campo_Relatorio("Data") With {.Text = Date.Today.ToString("dd/MM/yyyy")})
        Layout.Cabecalho.Add(New Campo_Relatorio("Assinatura") With {.Text = "______________________________"})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
