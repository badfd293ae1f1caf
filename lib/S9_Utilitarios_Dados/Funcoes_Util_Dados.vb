Imports System.Globalization
Imports System.Text
Imports System.Threading.Tasks
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Movimento

''' <summary>
''' Data helpers of the screens: the general log, and finding a product by the code typed.
''' </summary>
Partial Public Module Funcoes_Util_Dados

#Region "Log"

    ''' <summary>
    ''' Writes one entry of the general log (Log_Geral): area, screen, action kind and description,
    ''' under the branch and the employee (0: the current ones) and this computer, at the time it is
    ''' written. The level, the record it concerns (Ordem_Origem_Log, Nome_Origem_Log) and a value
    ''' other than zero are added to the description. The entry is written in the background unless
    ''' Aguardar; a failure to write it is traced and does not stop the screen.
    ''' </summary>
    Public Sub Gravar_Log(Modulo_Log As Modulo_Log,
                          Origem_Acao As Object,
                          Tipo_Log As Tipo_Log,
                          Optional Nivel As Nivel_Log = Nivel_Log.Normal,
                          Optional Descricao_Log As String = "",
                          Optional Ordem_Origem_Log As Long = 0,
                          Optional Valor As Decimal = 0,
                          Optional Nome_Origem_Log As String = "",
                          Optional Ordem_Filial As Integer = 0,
                          Optional Ordem_Funcionario As Integer = 0,
                          Optional Aguardar As Boolean = False,
                          Optional Buscados As String = Nothing,
                          Optional Filial_Ordem As Integer? = Nothing,
                          Optional _Forcar_Grava_Filial As Integer? = Nothing,
                          Optional Nome As String = Nothing,
                          Optional Filial As Integer? = Nothing)

        ' Other names some screens give the record's name and the branch.
        Nome_Origem_Log = If(Buscados, If(Nome, Nome_Origem_Log))
        Ordem_Filial = If(Filial_Ordem, If(_Forcar_Grava_Filial, If(Filial, Ordem_Filial)))

        Dim Entrada As New Log_Geral With {
            .Data_Hora = Date.Now,
            .Ordem_Filial = If(Ordem_Filial = 0, Ordem_Atual(Ambiente.Filial_Atual.Instancia), Ordem_Filial),
            .Ordem_Funcionario = If(Ordem_Funcionario = 0, Ordem_Atual(Ambiente.Usuario_Atual.Instancia), Ordem_Funcionario),
            .Computador = Environment.MachineName,
            .Modulo = Modulo_Log.ToString(),
            .Tela = If(Origem_Acao Is Nothing, "", Origem_Acao.ToString()),
            .Acao = Tipo_Log.ToString(),
            .Descricao = Descricao_Completa(Nivel, Descricao_Log, Ordem_Origem_Log, Nome_Origem_Log, Valor)
        }

        Dim Conexao = Ambiente.Banco_Dados.Conexao_Shop9
        Dim Caminho = Ambiente.Banco_Dados.Caminho_ArqID
        Dim Escrever As Action = Sub() Escrever_Log(Conexao, Caminho, Entrada)
        If Aguardar Then
            Escrever()
        Else
            Task.Run(Escrever)
        End If
    End Sub

    ''' <summary>
    ''' The description of a log entry: the text, then the record (Ordem and name), the value when
    ''' not zero and the level, e.g. "Alterou um registro [Registro 12 - Caixa 1] [Valor 10,50]
    ''' [Nível Detalhado]".
    ''' </summary>
    Public Function Descricao_Completa(Nivel As Nivel_Log, Descricao_Log As String, Ordem_Origem_Log As Long, Nome_Origem_Log As String, Valor As Decimal) As String
        Dim Texto As New StringBuilder(If(Descricao_Log, "").Trim())
        Dim Registro = String.Join(" - ", {If(Ordem_Origem_Log <> 0, "Registro " & Ordem_Origem_Log.ToString(), ""), If(Nome_Origem_Log, "").Trim()}.Where(Function(P) P <> ""))
        If Registro <> "" Then Texto.Append(" [").Append(Registro).Append("]")
        If Valor <> 0 Then Texto.Append(" [Valor ").Append(Valor.ToString("N2", New CultureInfo("pt-BR"))).Append("]")
        Texto.Append(" [Nível ").Append(Nivel.ToString()).Append("]")
        Return Texto.ToString().Trim()
    End Function

    Private Function Ordem_Atual(Instancia As Object) As Integer
        Try
            Dim Valor = If(Instancia Is Nothing, Nothing, Ler_Valor(Instancia, "Ordem"))
            Return If(Valor Is Nothing, 0, CInt(Valor))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Sub Escrever_Log(Conexao As String, Caminho_ArqID As String, Entrada As Log_Geral)
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Contexto.Set(Of Log_Geral)().Add(Entrada)
                Contexto.SaveChanges()
            End Using
        Catch ex As Exception
            Trace.TraceWarning("Log não gravado ({0} / {1} / {2}): {3}", Entrada.Modulo, Entrada.Tela, Entrada.Acao, ex.Message)
        End Try
    End Sub

#End Region

#Region "Produtos"

    ''' <summary>
    ''' The product code as it is stored: without the spaces and control characters a reader or
    ''' a paste adds. Completo also drops accents and every character other than letters, digits
    ''' and - . / _ and upper-cases the letters.
    ''' </summary>
    Public Function Limpa_Codigo_Produto(Codigo As String, Optional Completo As Boolean = False) As String
        If Codigo Is Nothing Then Return ""
        Dim Texto As New StringBuilder
        For Each C In Codigo.Trim()
            If Char.IsControl(C) OrElse Char.IsWhiteSpace(C) Then Continue For
            Texto.Append(C)
        Next
        If Not Completo Then Return Texto.ToString()

        Dim Sem_Acentos As New StringBuilder
        For Each C In Texto.ToString().Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(C) = UnicodeCategory.NonSpacingMark Then Continue For
            If Char.IsLetterOrDigit(C) OrElse "-./_".IndexOf(C) >= 0 Then Sem_Acentos.Append(Char.ToUpperInvariant(C))
        Next
        Return Sem_Acentos.ToString()
    End Function

    ''' <summary>
    ''' Finds the product of a typed code: the product's own code; the code of one item of a grade
    ''' product; the grade product's code followed by the size and the colour codes (3 digits each);
    ''' or the full code of an edition. A grade or edition product named without its item raises
    ''' Codigo_Incompleto_Grade / Codigo_Incompleto_Edicao (the edition one unless
    ''' Ignorar_Codigo_Incompleto_Edicao). Nothing found gives an empty result (Existe False).
    ''' </summary>
    Public Function Encontra_Produto(Codigo As String,
                                     Optional Ordem_Filial As Integer = 0,
                                     Optional Ignorar_Codigo_Incompleto_Edicao As Boolean = False,
                                     Optional Ignorar_Codigo_Incompleto_Grade As Boolean = False,
                                     Optional Contexto As S9DbContext = Nothing) As Retorno_Encontra_Produto
        Dim Retorno As New Retorno_Encontra_Produto
        Codigo = Limpa_Codigo_Produto(Codigo)
        If Codigo = "" Then Return Retorno

        Dim Proprio = Contexto Is Nothing
        If Proprio Then Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Try
            Dim Codigo_Grade As String = Convert.ToString(Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Grade))
            Dim Codigo_Edicao As String = Convert.ToString(Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Edicao))
            Dim Produtos = Contexto.Set(Of Prod_Serv)().AsNoTracking()

            ' The product's own code.
            Dim Produto = Produtos.FirstOrDefault(Function(P) P.Codigo = Codigo)
            If Produto IsNot Nothing Then
                If Produto.Tipo = Codigo_Grade AndAlso Not Ignorar_Codigo_Incompleto_Grade Then
                    Throw New Codigo_Incompleto_Grade(Produto.Ordem, Produto.Codigo, Produto.Nome)
                End If
                If Produto.Tipo = Codigo_Edicao AndAlso Not Ignorar_Codigo_Incompleto_Edicao Then
                    Throw New Codigo_Incompleto_Edicao(Produto.Ordem, Produto.Codigo, Produto.Nome)
                End If
                Return Do_Produto(Produto)
            End If

            Dim Grades = Contexto.Set(Of View_Prod_Serv_Grade)().AsNoTracking()

            ' The code of one item of a grade.
            Dim Grade = Grades.FirstOrDefault(Function(G) G.Codigo = Codigo)
            If Grade IsNot Nothing Then
                Dim Ordem_Produto = If(Grade.Ordem_Prod_Serv, 0)
                Produto = Produtos.FirstOrDefault(Function(P) P.Ordem = Ordem_Produto)
                If Produto IsNot Nothing Then Return Da_Grade(Produto, Grade)
            End If

            ' The grade product's code + size (3 digits) + colour (3 digits).
            If Codigo.Length > 6 Then
                Dim Base = Codigo.Substring(0, Codigo.Length - 6)
                Dim Tamanho = Codigo.Substring(Codigo.Length - 6, 3)
                Dim Cor = Codigo.Substring(Codigo.Length - 3, 3)
                Produto = Produtos.FirstOrDefault(Function(P) P.Codigo = Base AndAlso P.Tipo = Codigo_Grade)
                If Produto IsNot Nothing Then
                    Dim Ordem_Produto As Integer? = Produto.Ordem
                    Grade = Grades.Where(Function(G) G.Ordem_Prod_Serv = Ordem_Produto).ToList().
                        FirstOrDefault(Function(G) Tres_Digitos(G.Codigo_Tamanho) = Tamanho AndAlso Tres_Digitos(G.Codigo_Cor) = Cor)
                    If Grade IsNot Nothing Then Return Da_Grade(Produto, Grade)
                End If
            End If

            ' The full code of an edition.
            Dim Edicao = Contexto.Set(Of View_Prod_Serv_Edicao)().AsNoTracking().FirstOrDefault(Function(E) E.Codigo_Completo = Codigo)
            If Edicao IsNot Nothing Then
                Dim Ordem_Produto = CInt(If(Ler_Valor(Edicao, "Ordem_Prod_Serv"), 0))
                Produto = Produtos.FirstOrDefault(Function(P) P.Ordem = Ordem_Produto)
                If Produto IsNot Nothing Then
                    Retorno = Do_Produto(Produto)
                    Retorno.Codigo = Codigo
                    Retorno.Ordem_Edicao = Edicao.Ordem
                    Retorno.Edicao = Edicao.Codigo
                    Retorno.Nome_Edicao = Convert.ToString(Ler_Valor(Edicao, "Nome"))
                    Return Retorno
                End If
            End If

            Return Retorno
        Finally
            If Proprio Then Contexto.Dispose()
        End Try
    End Function

    Private Function Tres_Digitos(Codigo As String) As String
        Dim Texto = If(Codigo, "").Trim()
        Return If(Texto.Length >= 3, Texto, Texto.PadLeft(3, "0"c))
    End Function

    Private Function Do_Produto(Produto As Prod_Serv) As Retorno_Encontra_Produto
        Return New Retorno_Encontra_Produto With {
            .Ordem = Produto.Ordem,
            .Codigo = Produto.Codigo,
            .Nome = Produto.Nome,
            .Tipo = If(Produto.Tipo, ""),
            .Qtde_Fracionada_Casas_Decimais = Produto.Qtde_Fracionada_Casas_Decimais,
            .Preco_Fracionado_Casas_Decimais = Produto.Preco_Fracionado_Casas_Decimais
        }
    End Function

    Private Function Da_Grade(Produto As Prod_Serv, Grade As View_Prod_Serv_Grade) As Retorno_Encontra_Produto
        Dim Retorno = Do_Produto(Produto)
        Retorno.Ordem_Cor = Grade.Ordem_Cor
        Retorno.Ordem_Tamanho = Grade.Ordem_Tamanho
        Retorno.Cor = If(Grade.Codigo_Cor, "")
        Retorno.Tamanho = If(Grade.Codigo_Tamanho, "")
        Retorno.Nome_Cor = If(Grade.Nome_Cor, "")
        Retorno.Nome_Tamanho = If(Grade.Nome_Tamanho, "")
        Return Retorno
    End Function

#End Region

End Module
