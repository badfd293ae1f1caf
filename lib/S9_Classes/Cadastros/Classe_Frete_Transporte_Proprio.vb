Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Controller of the own-fleet freight register (table Frete, Tipo_Transporte "P"): the search, the
''' row with the prices of its state (Controlador_Frete_Estado), its vehicles
''' (Controlador_Transportes) and copying the prices of another own freight.
''' </summary>
Public Class Classe_Frete_Transporte_Proprio
    Inherits Classe_Frete

    ''' <summary>Raised when Acha1 has read a freight.</summary>
    Public Event Classe_Frete_Transporte_Proprio_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs)

    Public Sub New(Optional Usar_Filtro_Gravado As Boolean = True)
        MyBase.New("Busca_Frete_Proprio", Usar_Filtro_Gravado)
    End Sub

    Public Overrides ReadOnly Property Tipo_Transporte As String
        Get
            Return CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Transporte.Proprio))
        End Get
    End Property

    Private _Controlador_Transportes As Classe_Transporte_Proprio

    ''' <summary>The vehicles of the freight.</summary>
    Public ReadOnly Property Controlador_Transportes As Classe_Transporte_Proprio
        Get
            If _Controlador_Transportes Is Nothing Then _Controlador_Transportes = New Classe_Transporte_Proprio
            Return _Controlador_Transportes
        End Get
    End Property

    Private _Itens_Selecionados As Integer

    ''' <summary>How many vehicles are selected on the screen.</summary>
    Public Property Itens_Selecionados As Integer
        Get
            Return _Itens_Selecionados
        End Get
        Set(value As Integer)
            _Itens_Selecionados = value
            Envia_Propriedade_Alterada("Itens_Selecionados")
        End Set
    End Property

    Protected Overrides Function Linhas_Pesquisa(Contexto_Pesquisa As S9DbContext, Fretes As List(Of Frete)) As IEnumerable
        Return Fretes.Select(Function(F) New View_Frete_Proprio_Busca With {.Ordem = F.Ordem, .Codigo = F.Codigo, .Nome = F.Nome}).ToList()
    End Function

    ''' <summary>A new own freight with one state priced per item, and no vehicles.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Frete_Estado.Add(New Frete_Estado With {.Tipo_Calculo = "I"})
        Controlador_Transportes.Pesquisar(0)
        Envia_Linha_Alterada()
    End Sub

    ''' <summary>Reads the freight of code Valor (of key Valor with Usar_Ordem) with its prices and vehicles.</summary>
    Public Overloads Function Acha1(Valor As Object, Optional Usar_Ordem As Boolean = False, Optional Novo_Contexto As Boolean = True) As Boolean
        If Not MyBase.Acha1(Valor, Usar_Ordem, Novo_Contexto) Then Return False
        If Linha.Frete_Estado.Count = 0 Then Linha.Frete_Estado.Add(New Frete_Estado With {.Tipo_Calculo = "I"})
        Controlador_Transportes.Pesquisar(Linha.Ordem)
        Envia_Linha_Alterada()
        RaiseEvent Classe_Frete_Transporte_Proprio_Pesquisa_Concluida(Me, New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(1, Nothing, Nothing))
        Return True
    End Function

    ''' <summary>
    ''' Throws Campo_Obrigatorio_Branco without the state or, priced by weight, without weight
    ''' ranges; then writes the row.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Dim Estado = Controlador_Frete_Estado.Linha
        If Estado Is Nothing OrElse String.IsNullOrWhiteSpace(Estado.Estado) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Estado")
        If Classe_Frete_Transportadora.Primeiro_Estado_Sem_Pesos(Linha.Frete_Estado) IsNot Nothing Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Pesos", "O frete é calculado por peso e não tem nenhuma faixa de peso.")
        End If
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>
    ''' Copies into the row the prices of the own freight Ordem_Origem (its states and weight
    ''' ranges replace the row's), to be saved with it. Ordem_Destino: the freight receiving them
    ''' (below 1: the current row). Throws Campo_Incorreto when Ordem_Origem is not found.
    ''' </summary>
    Public Sub Copiar_Linha_De_Frete(Ordem_Destino As Integer, Ordem_Origem As Integer)
        If Ordem_Destino > 0 Then Acha1(Ordem_Destino, True)
        Dim Tipo = Tipo_Transporte
        Dim Origem As Frete
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Origem = Contexto.Set(Of Frete)().AsNoTracking().Include("Frete_Estado.Frete_Peso").FirstOrDefault(Function(F) F.Ordem = Ordem_Origem AndAlso F.Tipo_Transporte = Tipo)
        End Using
        If Origem Is Nothing Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Frete", "Frete não encontrado.")
        For Each Estado In Linha.Frete_Estado.ToList()
            Apagar_Linha_Filho(Linha.Frete_Estado, Estado)
        Next
        For Each Estado In Origem.Frete_Estado
            Linha.Frete_Estado.Add(Classe_Frete_Transportadora.Copia_Estado(Estado))
        Next
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Linha.Nome = Origem.Nome
        Envia_Linha_Alterada()
    End Sub

End Class
