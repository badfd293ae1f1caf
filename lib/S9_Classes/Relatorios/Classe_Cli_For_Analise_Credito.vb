Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Permissao

''' <summary>
''' Report of the analysis of the validity of credit: the customers whose credit limit (Limite_Credito) ends its
''' validity (Limite_Credito_Validade) between the two dates, with or without a pending credit file
''' (Ficha_Credito_Pendente) as chosen, by validity or by name. Corporate edition only.
''' </summary>
Public Class Classe_Cli_For_Analise_Credito
    Inherits Classe_Relatorio_Periodo

    Public Const Por_Validade As String = "Por Validade"
    Public Const Por_Nome As String = "Por Nome"
    Public Const Todas As String = "Todas"
    Public Const Com_Pendencias As String = "Com Pendências na Ficha"
    Public Const Sem_Pendencias As String = "Sem Pendências na Ficha"

    Public ReadOnly Property Lista_Tipos_Relatorio As String() = {Por_Validade, Por_Nome}
    Public Property Tipo_Relatorio As String = Por_Validade
    Public ReadOnly Property Lista_Pendencias As String() = {Todas, Com_Pendencias, Sem_Pendencias}
    Public Property Pendencias As String = Todas

    ''' <summary>The customers read by the last search.</summary>
    Public Property Linhas As New List(Of Cli_For)

    ''' <summary>The customers of the period and pendencies chosen, in the order of the kind of report.</summary>
    Public Shared Function Escolher(Clientes As IEnumerable(Of Cli_For), Inicio As Date, Fim As Date, Pendencias As String, Tipo_Relatorio As String) As List(Of Cli_For)
        Dim Escolhidos = Clientes.Where(Function(C) C.Limite_Credito_Validade.HasValue AndAlso C.Limite_Credito_Validade.Value.Date >= Inicio AndAlso
                                                    C.Limite_Credito_Validade.Value.Date <= Fim AndAlso
                                                    (Pendencias <> Com_Pendencias OrElse C.Ficha_Credito_Pendente) AndAlso
                                                    (Pendencias <> Sem_Pendencias OrElse Not C.Ficha_Credito_Pendente))
        If Tipo_Relatorio = Por_Nome Then Return Escolhidos.OrderBy(Function(C) C.Nome).ToList()
        Return Escolhidos.OrderBy(Function(C) C.Limite_Credito_Validade).ThenBy(Function(C) C.Nome).ToList()
    End Function

    ''' <summary>Checks the edition and the period, then reads the customers.</summary>
    Public Async Function Pesquisar() As Task
        If Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Relatorio_Exclusivo_Corporate()
        Validar_Periodo()
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date
        Dim Ate = Fim.AddDays(1)
        Linhas = Await Task.Run(Function()
                                    Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                                        Return Escolher(Contexto.Set(Of Cli_For)().AsNoTracking().
                                                        Where(Function(C) C.Limite_Credito_Validade >= Inicio AndAlso C.Limite_Credito_Validade < Ate).ToList(),
                                                        Inicio, Fim, Pendencias, Tipo_Relatorio)
                                    End Using
                                End Function)
    End Function

    ''' <summary>Prints the customers read.</summary>
    Public Sub Abrir_Relatorio_Contato()
        Dim Layout As New Modelo_Relatorio("Análise de Validade de Crédito")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Nome").Coluna("Fone_1", "Telefone").Coluna("Limite_Credito", "Limite", "N2", True).
            Coluna("Limite_Credito_Validade", "Validade", "dd/MM/yyyy").Coluna("Ficha_Credito_Pendente", "Ficha Pendente")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Validade") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        If Pendencias <> Todas Then Layout.Filtro("Pendências", Pendencias)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
