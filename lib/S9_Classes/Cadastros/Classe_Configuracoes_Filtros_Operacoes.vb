Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The filters of the operations search of one direction: the operation types listed (Tipos, the
''' codes of Operacoes.Tipo; none: every type), records per page and searching by the start of the
''' name. Gravar_Lista keeps them for the user; Limpa_Propriedades goes back to the defaults.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Operacoes
    Inherits Classe_Configuracoes_Filtros_Ativo_Inativo

    Public Sub New(Operacao As Enumerador.Tipos_Operacao)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem,
                   If(Operacao = Enumerador.Tipos_Operacao.Entrada, "Busca_Operacoes_Entrada", "Busca_Operacoes_Saida"), "", True)
    End Sub

    ''' <summary>The operation types listed, comma separated ("": every type).</summary>
    Public Property Tipos As String
        Get
            Return Valor_Campo_Tipado("Tipos", "")
        End Get
        Set(value As String)
            Valor_Campo("Tipos") = value
        End Set
    End Property

    ''' <summary>The codes of Tipos, one by one.</summary>
    Public Function Tipos_Selecionados() As List(Of String)
        Return If(Tipos, "").Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(T) T.Trim()).Where(Function(T) T <> "").ToList()
    End Function

    ''' <summary>Every type of operation, whatever Tipos holds.</summary>
    Public Property Tipo_Todas As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Todas", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Todas") = value
        End Set
    End Property

    ''' <summary>Back to the default filters: every type, the screen's page size.</summary>
    Public Sub Limpa_Propriedades()
        Tipos = ""
        Tipo_Todas = True
        Ativo = True
        Inativo = False
        Todos_Ativo_Inativo = False
        Registros_Pagina = 0
        Buscar_Apenas_Pelo_Inicio = False
    End Sub

    ''' <summary>The operations of Consulta that hold Texto (name or code), active or inactive as chosen, of the types chosen.</summary>
    Public Function Filtrar(Consulta As IQueryable(Of Operacoes), Texto As String) As IQueryable(Of Operacoes)
        If Filtra_Ativo_Inativo Then
            Dim Inativas = Inativo
            Consulta = Consulta.Where(Function(O) O.Inativo = Inativas)
        End If
        Dim Tipos = If(Tipo_Todas, New List(Of String), Tipos_Selecionados())
        If Tipos.Count > 0 Then Consulta = Consulta.Where(Function(O) Tipos.Contains(O.Tipo))
        Texto = If(Texto, "").Trim()
        If Texto <> "" Then
            If Buscar_Apenas_Pelo_Inicio Then
                Consulta = Consulta.Where(Function(O) O.Nome.StartsWith(Texto) OrElse O.Codigo = Texto)
            Else
                Consulta = Consulta.Where(Function(O) O.Nome.Contains(Texto) OrElse O.Codigo = Texto)
            End If
        End If
        Return Consulta
    End Function

End Class
