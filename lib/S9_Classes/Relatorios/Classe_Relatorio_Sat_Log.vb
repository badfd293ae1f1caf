Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Report of what was done with the SAT device in a period, from the activity log (Log_Geral): the extractions
''' of its log and the changes of its activation code, or one of them (Tipo: the screen that wrote the entry).
''' </summary>
Public Class Classe_Relatorio_Sat_Log
    Inherits Classe_Relatorio_Periodo

    ''' <summary>A kind of entry offered: the screen that writes it and its name.</summary>
    Public Class Tipo_Log
        Public Property Tipo As String
        Public Property Descricao As String
        Public Overrides Function ToString() As String
            Return Descricao
        End Function
    End Class

    Private _Tipo As String = ""

    Public ReadOnly Property Lista_Tipo As New List(Of Tipo_Log) From {
        New Tipo_Log With {.Tipo = "", .Descricao = "Todos"},
        New Tipo_Log With {.Tipo = [Enum].Telas.Tela_SAT_Log.ToString, .Descricao = "Extração de Log"},
        New Tipo_Log With {.Tipo = [Enum].Telas.Codigo_Ativacao_SAT.ToString, .Descricao = "Código de Ativação"}}

    ''' <summary>The kind printed ("" for all).</summary>
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, If(value, ""))
        End Set
    End Property

    ''' <summary>The entries of the last report.</summary>
    Public Property Linhas As New List(Of Log_Geral)

    Public Sub Validar()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
    End Sub

    ''' <summary>Validates the filters, reads the entries of the SAT screens in the period and opens their report.</summary>
    Public Sub Abrir_Relatorio()
        Validar()
        Dim Telas = Lista_Tipo.Where(Function(T) T.Tipo <> "" AndAlso (Tipo = "" OrElse T.Tipo = Tipo)).Select(Function(T) T.Tipo).ToList()
        Dim Inicio = Data_Inicial.Value.Date
        Dim Fim = Data_Final.Value.Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Linhas = Contexto.Set(Of Log_Geral)().AsNoTracking().
                Where(Function(L) Telas.Contains(L.Tela) AndAlso L.Data_Hora >= Inicio AndAlso L.Data_Hora < Fim).
                OrderBy(Function(L) L.Data_Hora).ToList()
        End Using
        Dim Layout As New Modelo_Relatorio("Log do SAT")
        Layout.Coluna("Data_Hora", "Data", "dd/MM/yyyy HH:mm:ss").Coluna("Computador", "Computador").Coluna("Tela", "Tipo").Coluna("Descricao", "Descrição")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Inicio.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Tipo", Lista_Tipo.Where(Function(T) T.Tipo = Tipo).Select(Function(T) T.Descricao).FirstOrDefault())
        Dim Abrir = Sub()
                        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
                        Relatorio.Abrir(Linhas, Layout)
                    End Sub
        If Application.Current Is Nothing OrElse Application.Current.Dispatcher.CheckAccess() Then Abrir() Else Application.Current.Dispatcher.Invoke(Abrir)
    End Sub

End Class
