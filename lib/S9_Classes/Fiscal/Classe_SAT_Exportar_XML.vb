Imports System.IO
Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The export of the XML of the CF-e (SAT, model 59) issued by a branch in a period, of one customer when chosen
''' and of a range of numbers when given: each authorised XML is written to the folder Caminho as
''' &lt;access key&gt;.xml. Exportar returns how many were written.
''' </summary>
Public Class Classe_SAT_Exportar_XML
    Inherits Classe_Relatorio_Periodo

    Private _Caminho As String = ""
    Private _Nota_Inicial As Integer
    Private _Nota_Final As Integer

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The folder the files are written to.</summary>
    Public Property Caminho As String
        Get
            Return _Caminho
        End Get
        Set(value As String)
            SetProperty(_Caminho, value)
        End Set
    End Property

    ''' <summary>The first number exported (0: from the first).</summary>
    Public Property Nota_Inicial As Integer
        Get
            Return _Nota_Inicial
        End Get
        Set(value As Integer)
            SetProperty(_Nota_Inicial, value)
        End Set
    End Property

    ''' <summary>The last number exported (0: to the last).</summary>
    Public Property Nota_Final As Integer
        Get
            Return _Nota_Final
        End Get
        Set(value As Integer)
            SetProperty(_Nota_Final, value)
        End Set
    End Property

    ''' <summary>Branch, dates and folder required; the first number and date not after the last ones.</summary>
    Public Sub Validar()
        If Detalhe_Filial.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Filial.Valor_Salvar) OrElse CInt(Detalhe_Filial.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If String.IsNullOrWhiteSpace(Caminho) Then Throw New Campo_Obrigatorio_Branco("Caminho", "Informe a pasta para onde os arquivos serão exportados.")
        If Data_Inicial.Value.Date > Data_Final.Value.Date Then Throw New Campo_Incorreto("Data Inicial", "A data inicial não pode ser posterior à data final.")
        If Nota_Final > 0 AndAlso Nota_Inicial > Nota_Final Then Throw New Campo_Incorreto("Nota Inicial", "A nota inicial não pode ser maior que a nota final.")
    End Sub

    ''' <summary>Whether a CF-e number lies in the range asked (a bound of 0 is open).</summary>
    Public Shared Function Na_Faixa(Numero As String, Inicial As Integer, Final As Integer) As Boolean
        Dim Valor = CLng(Val(Numero))
        Return (Inicial = 0 OrElse Valor >= Inicial) AndAlso (Final = 0 OrElse Valor <= Final)
    End Function

    ''' <summary>Checks the filters and writes the XML of each CF-e found; the count written.</summary>
    Public Function Exportar() As Task(Of Integer)
        Return Task.Run(Function()
                            Validar()
                            Dim Filial = CInt(Detalhe_Filial.Valor_Salvar)
                            Dim Cliente = If(Detalhe_Cli_For.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Cli_For.Valor_Salvar), 0, CInt(Detalhe_Cli_For.Valor_Salvar))
                            Dim Inicio = Data_Inicial.Value.Date
                            Dim Fim = Data_Final.Value.Date.AddDays(1)
                            Dim Documentos As List(Of Movimento_Documentos_Fiscais)
                            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                                Documentos = (From D In Contexto.Set(Of Movimento_Documentos_Fiscais)().AsNoTracking()
                                              Join M In Contexto.Set(Of Movimento)() On D.Ordem_Movimento Equals M.Ordem
                                              Where D.Modelo = Classe_Relatorio_Sat_CFe_Emitidos.Modelo_CFe AndAlso M.Ordem_Filial = Filial AndAlso
                                                    D.Data_Emissao >= Inicio AndAlso D.Data_Emissao < Fim AndAlso
                                                    (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso D.XML_Autorizacao IsNot Nothing
                                              Select D).ToList()
                            End Using
                            Dim Exportados = Documentos.Where(Function(D) Na_Faixa(D.Numero, Nota_Inicial, Nota_Final) AndAlso D.XML_Autorizacao <> "").ToList()
                            Directory.CreateDirectory(Caminho)
                            For Each D In Exportados
                                File.WriteAllText(Path.Combine(Caminho, If(String.IsNullOrEmpty(D.Chave_Acesso), "CFe_" & D.Numero, D.Chave_Acesso) & ".xml"), D.XML_Autorizacao)
                            Next
                            Return Exportados.Count
                        End Function)
    End Function

End Class
