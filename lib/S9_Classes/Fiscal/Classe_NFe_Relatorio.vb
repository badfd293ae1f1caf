Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' Report of the NF-e (model 55) issued by a branch (all when none is chosen) in a period: each one with its
''' sale's customer, value and situation (authorised, cancelled, denied), those of the situations chosen, in the
''' order of their numbers or of their dates. Pesquisar_NFe reads them and raises Pesquisa_Concluida (with the
''' error of the reading, if any); Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_NFe_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler


    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The model of the documents of the report.</summary>
    Public Overridable ReadOnly Property Modelo As String = "55"
    Public Overridable ReadOnly Property Titulo As String = "NF-e Emitidas"

    ''' <summary>The situations printed.</summary>
    Public Property Check_Autorizadas As Boolean = True
    Public Property Check_Canceladas As Boolean = True
    Public Property Check_Denegadas As Boolean = True

    ''' <summary>In the order of the dates (else of the numbers).</summary>
    Public Property Ordenar_Por_Data As Boolean

    ''' <summary>The documents read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_CFe_Emitido)

    Public Sub Validar()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
    End Sub

    ''' <summary>The situation of a document: cancelled, denied (a denial protocol) or authorised.</summary>
    Public Shared Function Situacao(Documento As Movimento_Documentos_Fiscais) As String
        If Documento.Documento_Cancelado Then Return "Cancelada"
        If Not String.IsNullOrEmpty(Documento.Protocolo_Denegado) Then Return "Denegada"
        Return "Autorizada"
    End Function

    ''' <summary>The documents of the situations chosen, in the order asked.</summary>
    Public Function Escolher(Documentos As IEnumerable(Of Linha_CFe_Emitido)) As List(Of Linha_CFe_Emitido)
        Dim Escolhidos = Documentos.Where(Function(D) (Check_Autorizadas AndAlso D.Situacao = "Autorizada") OrElse
                                                      (Check_Canceladas AndAlso D.Situacao = "Cancelada") OrElse
                                                      (Check_Denegadas AndAlso D.Situacao = "Denegada"))
        If Ordenar_Por_Data Then Return Escolhidos.OrderBy(Function(D) D.Data).ThenBy(Function(D) CLng(Val(D.Numero))).ToList()
        Return Escolhidos.OrderBy(Function(D) D.Serie).ThenBy(Function(D) CLng(Val(D.Numero))).ToList()
    End Function

    Private Function Ler() As List(Of Linha_CFe_Emitido)
        Dim Filial = If(Detalhe_Filial.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Filial.Valor_Salvar), 0, CInt(Detalhe_Filial.Valor_Salvar))
        Dim Inicio = Data_Inicial.Value.Date
        Dim Fim = Data_Final.Value.Date.AddDays(1)
        Dim Do_Modelo = Modelo
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos = (From D In Contexto.Set(Of Movimento_Documentos_Fiscais)().AsNoTracking()
                         Join M In Contexto.Set(Of Movimento)() On D.Ordem_Movimento Equals M.Ordem
                         Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Clientes = Group
                         From C In Clientes.DefaultIfEmpty()
                         Where D.Modelo = Do_Modelo AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso D.Data_Emissao >= Inicio AndAlso D.Data_Emissao < Fim
                         Select New With {.Documento = D, .Cliente = If(C Is Nothing, "", C.Nome), M.Preco_Final_Somado}).ToList()
            Return Lidos.Select(Function(L) New Linha_CFe_Emitido With {
                .Data = L.Documento.Data_Emissao, .Numero = L.Documento.Numero, .Serie = L.Documento.Serie, .Chave_Acesso = L.Documento.Chave_Acesso,
                .Cliente = L.Cliente, .Situacao = Situacao(L.Documento), .Valor = L.Preco_Final_Somado}).ToList()
        End Using
    End Function

    ''' <summary>Validates the filters and reads the documents; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_NFe()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Linhas = Escolher(Ler())
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the documents read.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio(Titulo)
        Layout.Coluna("Data", "Emissão", "dd/MM/yyyy HH:mm").Coluna("Serie", "Série").Coluna("Numero", "Número").
            Coluna("Cliente", "Cliente").Coluna("Situacao", "Situação").Coluna("Valor", "Valor", "N2", True).Coluna("Chave_Acesso", "Chave de Acesso")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Paisagem = True
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
