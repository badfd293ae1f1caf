Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the CF-e (SAT, model 59) issued by a branch in a period: each one with its sale's
''' customer and value, or summed up by day or month (Listas.Tipo). Check_Canceladas leaves the
''' cancelled ones out, Check_Autorizadas the authorised ones.
''' </summary>
Public Class Classe_Relatorio_Sat_CFe_Emitidos
    Inherits Classe_Relatorio_Periodo

    Public Const Modelo_CFe As String = "59"

    Private _Check_Canceladas As Boolean
    Private _Check_Autorizadas As Boolean

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Listas As New Listas_Relatorio_Sat_CFe_Emitidos

    ''' <summary>The cancelled CF-e are not printed.</summary>
    Public Property Check_Canceladas As Boolean
        Get
            Return _Check_Canceladas
        End Get
        Set(value As Boolean)
            SetProperty(_Check_Canceladas, value)
        End Set
    End Property

    ''' <summary>The authorised (not cancelled) CF-e are not printed.</summary>
    Public Property Check_Autorizadas As Boolean
        Get
            Return _Check_Autorizadas
        End Get
        Set(value As Boolean)
            SetProperty(_Check_Autorizadas, value)
        End Set
    End Property

    ''' <summary>The lines of the last report.</summary>
    Public Property Linhas As New List(Of Linha_CFe_Emitido)

    ''' <summary>Branch and dates required, the final date not before the first.</summary>
    Public Sub Validar()
        If Detalhe_Filial.Valor_Salvar Is Nothing OrElse CInt(Detalhe_Filial.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
    End Sub

    ''' <summary>
    ''' The lines of the report from the CF-e read (each with the customer's name and the sale's
    ''' value): the situations not wanted left out, then each CF-e or the sums by day or month.
    ''' </summary>
    Public Shared Function Montar_Linhas(CFes As IEnumerable(Of Linha_CFe_Emitido), Tipo As Integer, Sem_Canceladas As Boolean, Sem_Autorizadas As Boolean) As List(Of Linha_CFe_Emitido)
        Dim Escolhidos = CFes.Where(Function(C) Not (Sem_Canceladas AndAlso C.Situacao = "Cancelado") AndAlso
                                                Not (Sem_Autorizadas AndAlso C.Situacao = "Autorizado")).
                              OrderBy(Function(C) C.Data).ThenBy(Function(C) C.Numero).ToList()
        If Tipo = Listas_Relatorio_Sat_CFe_Emitidos.Por_Documento Then Return Escolhidos
        Dim Formato = If(Tipo = Listas_Relatorio_Sat_CFe_Emitidos.Por_Mes, "MM/yyyy", "dd/MM/yyyy")
        Return (From C In Escolhidos
                Group C By Periodo = If(C.Data.HasValue, C.Data.Value.ToString(Formato), "") Into Do_Periodo = Group
                Select New Linha_CFe_Emitido With {.Periodo = Periodo, .Data = Do_Periodo.First().Data,
                                                   .Quantidade = Do_Periodo.Count(), .Valor = Do_Periodo.Sum(Function(C) C.Valor)}).ToList()
    End Function

    ''' <summary>Reads the CF-e of the filters.</summary>
    Private Function Ler_CFes() As List(Of Linha_CFe_Emitido)
        Dim Filial = CInt(Detalhe_Filial.Valor_Salvar)
        Dim Inicio = Data_Inicial.Value.Date
        Dim Fim = Data_Final.Value.Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos = (From D In Contexto.Set(Of Movimento_Documentos_Fiscais)().AsNoTracking()
                         Join M In Contexto.Set(Of Movimento)() On D.Ordem_Movimento Equals M.Ordem
                         Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Clientes = Group
                         From C In Clientes.DefaultIfEmpty()
                         Where D.Modelo = Modelo_CFe AndAlso M.Ordem_Filial = Filial AndAlso D.Data_Emissao >= Inicio AndAlso D.Data_Emissao < Fim
                         Select New With {D.Data_Emissao, D.Numero, D.Serie, D.Chave_Acesso, D.Documento_Cancelado,
                                          .Cliente = If(C Is Nothing, "", C.Nome), M.Preco_Final_Somado}).ToList()
            Return Lidos.Select(Function(L) New Linha_CFe_Emitido With {
                .Data = L.Data_Emissao, .Numero = L.Numero, .Serie = L.Serie, .Chave_Acesso = L.Chave_Acesso, .Cliente = L.Cliente,
                .Situacao = If(L.Documento_Cancelado, "Cancelado", "Autorizado"), .Valor = L.Preco_Final_Somado}).ToList()
        End Using
    End Function

    ''' <summary>Validates the filters, reads the CF-e and opens their report (on the screen's thread).</summary>
    Public Sub Abrir_Relatorio()
        Validar()
        Linhas = Montar_Linhas(Ler_CFes(), Listas.Tipo, Check_Canceladas, Check_Autorizadas)
        Dim Layout As New Modelo_Relatorio("CF-e Emitidos")
        If Listas.Tipo = Listas_Relatorio_Sat_CFe_Emitidos.Por_Documento Then
            Layout.Coluna("Data", "Emissão", "dd/MM/yyyy HH:mm").Coluna("Numero", "Número").Coluna("Serie", "Série").
                Coluna("Cliente", "Cliente").Coluna("Situacao", "Situação").Coluna("Valor", "Valor", "N2", True).Coluna("Chave_Acesso", "Chave de Acesso")
        Else
            Layout.Coluna("Periodo", If(Listas.Tipo = Listas_Relatorio_Sat_CFe_Emitidos.Por_Mes, "Mês", "Dia")).
                Coluna("Quantidade", "CF-e", "N0", True).Coluna("Valor", "Valor", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        If Check_Canceladas Then Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = "Sem os CF-e cancelados"})
        If Check_Autorizadas Then Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = "Sem os CF-e autorizados"})
        Dim Abrir = Sub()
                        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
                        Relatorio.Abrir(Linhas, Layout)
                    End Sub
        If Application.Current Is Nothing OrElse Application.Current.Dispatcher.CheckAccess() Then Abrir() Else Application.Current.Dispatcher.Invoke(Abrir)
    End Sub

End Class
