Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Report of the to-do items of the current user: one item (Pesquisa_A_Fazer with its Ordem) or, with the filters,
''' those written between two dates, of the area chosen (all when none), the most urgent first. The search raises
''' Pesquisa_Concluida; Abrir_Relatorios prints the items read.
''' </summary>
Public Class Classe_A_Fazer_Relatorio
    Inherits S9Classe_Dados(Of A_Fazer)

    Private _Data_Inicial As Date? = New Date(Date.Today.Year, Date.Today.Month, 1)
    Private _Data_Final As Date? = Date.Today
    Private _Ordem As Long
    Private _Usar_Filtros As Boolean

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The active areas offered, and the one chosen (Nothing: all).</summary>
    Public ReadOnly Property Areas As New ObservableCollection(Of A_Fazer_Areas)
    Public Property Area As A_Fazer_Areas

    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    Public Property Data_Final As Date?
        Get
            Return _Data_Final
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final, value)
        End Set
    End Property

    ''' <summary>Lists the active areas, by name.</summary>
    Public Sub Adiciona_Area()
        Areas.Clear()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each A In Contexto.Set(Of A_Fazer_Areas)().AsNoTracking().Where(Function(X) Not X.Inativo).OrderBy(Function(X) X.Nome).ToList()
                Areas.Add(A)
            Next
        End Using
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = CInt(_Ordem)
        Dim Usuario = Ambiente.Usuario_Atual.Instancia
        Dim Funcionario = If(Usuario Is Nothing, 0, CInt(Usuario.Ordem))
        Dim Filtros = _Usar_Filtros
        Dim Inicio = If(Data_Inicial, Date.MinValue).Date, Fim = If(Data_Final, Date.MaxValue.AddDays(-1)).Date.AddDays(1)
        Dim Ordem_Area = If(Area Is Nothing, 0, Area.Ordem)
        Return Contexto_Pesquisa.Set(Of A_Fazer)().
            Where(Function(A) (Ordem = 0 OrElse A.Ordem = Ordem) AndAlso (Ordem <> 0 OrElse A.Ordem_Funcionario = Funcionario) AndAlso
                              (Not Filtros OrElse (A.Data_Cadastro >= Inicio AndAlso A.Data_Cadastro < Fim AndAlso (Ordem_Area = 0 OrElse A.Ordem_Area = Ordem_Area)))).
            OrderBy(Function(A) A.Concluido).ThenBy(Function(A) A.Terminar_Ate).ThenByDescending(Function(A) A.Prioridade)
    End Function

    ''' <summary>Reads the item Ordem (0: the user's items); Usar_Filtros adds the period (required) and the area. Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisa_A_Fazer(Ordem As Long, Usar_Filtros As Boolean)
        If Usar_Filtros Then
            If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
            If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
            If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Obrigatorio_Branco("Data Final", "A data final não pode ser anterior à data inicial.")
        End If
        _Ordem = Ordem
        _Usar_Filtros = Usar_Filtros
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, False, True)
    End Sub

    ''' <summary>Prints the items read.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio("A Fazer")
        Layout.Coluna("Titulo", "Título").Coluna("Descricao", "Descrição").Coluna("Prioridade", "Prioridade", "N0").
            Coluna("Terminar_Ate", "Terminar até", "dd/MM/yyyy").Coluna("Concluido", "Concluído")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If _Usar_Filtros Then
            Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
            If Area IsNot Nothing Then Layout.Filtro("Área", Area.Nome)
        End If
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
