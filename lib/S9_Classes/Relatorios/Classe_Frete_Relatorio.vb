Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the freights of the carriers (table Frete, Tipo_Transporte "T"): for the carrier chosen (all when
''' none), the state chosen (all when blank), active, inactive or all, the values of each state of the kind of
''' calculation chosen: by item ("I": first and additional item, to the capital and the interior), by order ("E") or by
''' weight ("P": one line per weight range). Pesquisar_Frete reads them into Lista and raises
''' Relatorio_Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Frete_Relatorio
    Inherits BindableBase

    Public Const Por_Item As String = "I"
    Public Const Por_Encomenda As String = "E"
    Public Const Por_Peso As String = "P"
    Public Const Ativos As String = "Ativos"
    Public Const Inativos As String = "Inativos"
    Public Const Todos As String = "Todos"

    Public Event Relatorio_Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>The kind of transport the report reads.</summary>
    Public Overridable ReadOnly Property Tipo_Transporte As String
        Get
            Return CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Transporte.Transportadora))
        End Get
    End Property

    ''' <summary>The title of the report.</summary>
    Protected Overridable ReadOnly Property Titulo As String
        Get
            Return "Fretes de Transportadoras"
        End Get
    End Property

    Public ReadOnly Property Detalhe_Frete As New Detalhes_Sub_Tabela(Of Frete)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The states offered ("": all) and the one chosen.</summary>
    Public ReadOnly Property Lista_Estados As String() = {""}.Concat(Classe_Frete.Estados_Brasil).ToArray()
    Public Property Estado As String = ""

    ''' <summary>The kinds of calculation offered (Valor: "I" by item, "E" by order, "P" by weight) and the one chosen.</summary>
    Public ReadOnly Property Lista_Tipos_Frete As New Lista_Combo({New Enum_Combo(Por_Item, Por_Item, "Por Item", Nothing),
                                                                   New Enum_Combo(Por_Encomenda, Por_Encomenda, "Por Encomenda", Nothing),
                                                                   New Enum_Combo(Por_Peso, Por_Peso, "Por Peso", Nothing)})
    Public Property Tipo_Frete As Enum_Combo = Lista_Tipos_Frete(0)

    Public ReadOnly Property Lista_Atividades As String() = {Ativos, Inativos, Todos}
    Public Property Atividade As String = Ativos

    ''' <summary>The lines read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Frete_Relatorio)

    ''' <summary>
    ''' The lines of the freights given: of the state (all when blank) and the kind of calculation ("I", "E" or "P"),
    ''' by freight, state and weight.
    ''' </summary>
    Public Shared Function Montar_Linhas(Fretes As IEnumerable(Of Frete), Estado As String, Tipo_Calculo As String) As List(Of Linha_Frete_Relatorio)
        Dim Linhas As New List(Of Linha_Frete_Relatorio)
        For Each F In Fretes.OrderBy(Function(X) X.Nome)
            For Each E In F.Frete_Estado.Where(Function(X) (String.IsNullOrEmpty(Estado) OrElse X.Estado = Estado) AndAlso X.Tipo_Calculo = Tipo_Calculo).OrderBy(Function(X) X.Estado)
                If Tipo_Calculo <> Por_Peso Then
                    Linhas.Add(Nova_Linha(F, E, Nothing))
                Else
                    Linhas.AddRange(E.Frete_Peso.OrderBy(Function(X) X.Peso_Inicial).Select(Function(P) Nova_Linha(F, E, P)))
                End If
            Next
        Next
        Return Linhas
    End Function

    Private Shared Function Nova_Linha(F As Frete, E As Frete_Estado, P As Frete_Peso) As Linha_Frete_Relatorio
        Dim Linha As New Linha_Frete_Relatorio With {.Codigo = F.Codigo, .Nome = F.Nome, .Inativo = F.Inativo, .Estado = E.Estado, .Capital = E.Capital,
                                                     .Tipo_Calculo = E.Tipo_Calculo, .Capital_Item_Primeiro = E.Capital_Item_Primeiro,
                                                     .Capital_Item_Adicional = E.Capital_Item_Adicional, .Interior_Item_Primeiro = E.Interior_Item_Primeiro,
                                                     .Interior_Item_Adicional = E.Interior_Item_Adicional, .Capital_Encomenda = E.Capital_Encomenda,
                                                     .Interior_Encomenda = E.Interior_Encomenda}
        If P IsNot Nothing Then
            Linha.Peso_Inicial = P.Peso_Inicial
            Linha.Peso_Final = P.Peso_Final
            Linha.Valor_Primeiro = P.Valor_Primeiro
            Linha.Valor_Adicional = P.Valor_Adicional
        End If
        Return Linha
    End Function

    ''' <summary>Reads the freights of the filters into Lista; Relatorio_Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Frete()
        Dim Erro As Exception = Nothing
        Try
            Dim Tipo = Tipo_Transporte
            Dim Ordem_Frete = CInt(If(Detalhe_Frete.Valor_Salvar, 0))
            Dim Somente_Ativos = Atividade = Ativos, Somente_Inativos = Atividade = Inativos
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Fretes = Contexto.Set(Of Frete)().AsNoTracking().Include("Frete_Estado.Frete_Peso").
                    Where(Function(F) F.Tipo_Transporte = Tipo AndAlso (Ordem_Frete = 0 OrElse F.Ordem = Ordem_Frete) AndAlso
                                      (Not Somente_Ativos OrElse Not F.Inativo) AndAlso (Not Somente_Inativos OrElse F.Inativo)).ToList()
                Lista = Montar_Linhas(Fretes, Estado, If(Tipo_Frete Is Nothing, Por_Item, CStr(Tipo_Frete.Valor)))
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Relatorio_Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the lines given with the columns of the kind of calculation ("I", "E" or "P") and the logo given.</summary>
    Public Sub Abrir_Relatorios(Tipo As String, Linhas As IEnumerable, Logotipo As String)
        Dim Layout As New Modelo_Relatorio(Titulo & If(Tipo = Por_Peso, " - Por Peso", If(Tipo = Por_Encomenda, " - Por Encomenda", " - Por Item")))
        Layout.Campo_Grupo = "Codigo+Nome"
        Layout.Titulo_Grupo = "Frete: "
        Layout.Coluna("Estado", "UF").Coluna("Capital", "Capital")
        If Tipo = Por_Peso Then
            Layout.Coluna("Peso_Inicial", "Peso Inicial", "N3").Coluna("Peso_Final", "Peso Final", "N3").
                Coluna("Valor_Primeiro", "Primeiro", "N2").Coluna("Valor_Adicional", "Adicional", "N2")
        ElseIf Tipo = Por_Encomenda Then
            Layout.Coluna("Capital_Encomenda", "Capital", "N2").Coluna("Interior_Encomenda", "Interior", "N2")
        Else
            Layout.Coluna("Capital_Item_Primeiro", "Capital 1º Item", "N2").Coluna("Capital_Item_Adicional", "Capital Adicional", "N2").
                Coluna("Interior_Item_Primeiro", "Interior 1º Item", "N2").
                Coluna("Interior_Item_Adicional", "Interior Adicional", "N2")
            Layout.Paisagem = True
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Frete", Detalhe_Frete.Valor_Detalhe)
        Layout.Filtro("Estado", Estado)
        Layout.Filtro("Situação", Atividade)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        If Not String.IsNullOrEmpty(Logotipo) Then Layout.Imagem.Caminho = Logotipo
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
