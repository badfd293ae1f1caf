Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The delivery of a movement (table Movimento_Entrega): the address, taken from the customer's main
''' or delivery address (Atualiza_Endereco), the carrier, the transport chosen and its freight,
''' which Gravar_Dados_Movimento puts in the movement.
''' </summary>
Public Class Classe_Movimento_Entrega
    Inherits S9Classe_Dados(Of Movimento_Entrega)

    Private ReadOnly _Controlador_Movimento As Classe_Movimento
    Private _Detalhe_Transportadora As Detalhes_Sub_Tabela(Of View_Frete_Transporte_Transportadora)
    Private _Transporte_Selecionado As Object
    Private _Controlador_Volumes As Classe_Entrega_Volumes

    Public Event Pesquisas_Concluidas()

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    Public ReadOnly Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    ''' <summary>
    ''' The carrier of the delivery (Linha.Ordem_Transportadora, its Frete), found by its code, with the customer/supplier of
    ''' its register (Frete_Transportadora.Ordem_Cli_For) as the additional value.
    ''' </summary>
    Public ReadOnly Property Detalhe_Transportadora As Detalhes_Sub_Tabela(Of View_Frete_Transporte_Transportadora)
        Get
            If _Detalhe_Transportadora Is Nothing Then
                _Detalhe_Transportadora = New Detalhes_Sub_Tabela(Of View_Frete_Transporte_Transportadora)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem", Campo_Adicional:="Ordem_Cli_For")
                AddHandler _Detalhe_Transportadora.Valor_SalvarChanged,
                    Sub() If Linha IsNot Nothing Then Linha.Ordem_Transportadora = CInt(If(_Detalhe_Transportadora.Valor_Salvar, 0))
            End If
            Return _Detalhe_Transportadora
        End Get
    End Property

    ''' <summary>The volumes of the delivery, listed for the movement on first use.</summary>
    Public ReadOnly Property Controlador_Volumes As Classe_Entrega_Volumes
        Get
            If _Controlador_Volumes Is Nothing Then
                _Controlador_Volumes = New Classe_Entrega_Volumes
                If _Controlador_Movimento.Linha IsNot Nothing Then _Controlador_Volumes.Pesquisar(_Controlador_Movimento.Linha.Ordem, True)
            End If
            Return _Controlador_Volumes
        End Get
    End Property

    ''' <summary>The transport chosen in the screen's list.</summary>
    Public Property Transporte_Selecionado As Object
        Get
            Return _Transporte_Selecionado
        End Get
        Set(value As Object)
            _Transporte_Selecionado = value
            Envia_Propriedade_Alterada("Transporte_Selecionado")
        End Set
    End Property

    Public Property Transporte_Selecionado_Ordem As Integer
        Get
            Return If(Linha Is Nothing, 0, Linha.Ordem_Transporte)
        End Get
        Set(value As Integer)
            If Linha IsNot Nothing Then Linha.Ordem_Transporte = value
        End Set
    End Property

    ''' <summary>The freight of the transport chosen.</summary>
    Public Property Valor_Frete_Selecionado As Decimal
        Get
            Return If(Linha Is Nothing, 0D, Linha.Valor_Frete)
        End Get
        Set(value As Decimal)
            If Linha Is Nothing Then Exit Property
            Linha.Valor_Frete = value
            Envia_Propriedade_Alterada("Valor_Frete_Selecionado")
        End Set
    End Property

    ''' <summary>The movement's gross weight (Peso_Final), which the per-weight freights use.</summary>
    Public Property Peso As Decimal
        Get
            Return If(_Controlador_Movimento.Linha Is Nothing, 0D, _Controlador_Movimento.Linha.Peso_Final)
        End Get
        Set(value As Decimal)
            If _Controlador_Movimento.Linha Is Nothing Then Exit Property
            _Controlador_Movimento.Linha.Peso_Final = value
            Envia_Propriedade_Alterada("Peso")
        End Set
    End Property

    ''' <summary>The units of the products left in the movement (no services), which the per-item freights use.</summary>
    Public ReadOnly Property Quantidade_Itens As Decimal
        Get
            Return _Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos.Sum(Function(I) I.Quantidade)
        End Get
    End Property

    ''' <summary>
    ''' The active freights with prices for the delivery's state, each with its value for this delivery (Montar_Linhas_Frete),
    ''' read on each use.
    ''' </summary>
    Public ReadOnly Property Linhas_Frete As List(Of View_Frete_Simples)
        Get
            If Linha Is Nothing OrElse String.IsNullOrEmpty(Linha.Estado) Then Return New List(Of View_Frete_Simples)
            Dim Estado = Linha.Estado
            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                Dim Fretes = Contexto.Set(Of Frete)().AsNoTracking().Include("Frete_Estado.Frete_Peso").
                    Where(Function(F) Not F.Inativo AndAlso F.Frete_Estado.Any(Function(E) E.Estado = Estado)).ToList()
                Dim Ordens = Fretes.Select(Function(F) F.Ordem).ToList()
                Dim Transportadoras = Contexto.Set(Of Frete_Transportadora)().AsNoTracking().Where(Function(T) Ordens.Contains(T.Ordem_Frete)).ToList()
                Return Montar_Linhas_Frete(Fretes, Transportadoras, Estado, Linha.Cidade, Quantidade_Itens, Peso)
            End Using
        End Get
    End Property

    ''' <summary>
    ''' The rows of the freights with prices for the state, by name: the capital's prices when the city is the state's Capital,
    ''' else the interior's; per item ("I") the first unit and each further one, per parcel ("E") the parcel's value, per weight
    ''' ("P") the first unit and each further one of the weight's range (a weight no range holds gives no row, as does a state
    ''' whose row holds no price for its calculation: the carrier register writes a row for every state). A carrier's row
    ''' has its carrier (Frete_Transportadora.Ordem_Frete, the key of Detalhe_Transportadora) in Ordem_Frete.
    ''' </summary>
    Public Shared Function Montar_Linhas_Frete(Fretes As IEnumerable(Of Frete), Transportadoras As IEnumerable(Of Frete_Transportadora), Estado As String,
                                               Cidade As String, Unidades As Decimal, Peso As Decimal) As List(Of View_Frete_Simples)
        Dim Linhas As New List(Of View_Frete_Simples)
        Dim Adicionais = Math.Max(Unidades - 1D, 0D)
        For Each F In Fretes.OrderBy(Function(X) X.Nome)
            Dim E = F.Frete_Estado.FirstOrDefault(Function(X) X.Estado = Estado)
            If E Is Nothing Then Continue For
            Dim Capital = String.Equals(If(Cidade, "").Trim(), If(E.Capital, "").Trim(), StringComparison.CurrentCultureIgnoreCase)
            Dim Valor As Decimal
            Select Case E.Tipo_Calculo
                Case Classe_Frete_Relatorio.Por_Item
                    If {E.Capital_Item_Primeiro, E.Capital_Item_Adicional, E.Interior_Item_Primeiro, E.Interior_Item_Adicional}.All(Function(V) V = 0) Then Continue For
                    Valor = If(Capital, E.Capital_Item_Primeiro + Adicionais * E.Capital_Item_Adicional, E.Interior_Item_Primeiro + Adicionais * E.Interior_Item_Adicional)
                Case Classe_Frete_Relatorio.Por_Encomenda
                    If E.Capital_Encomenda = 0 AndAlso E.Interior_Encomenda = 0 Then Continue For
                    Valor = If(Capital, E.Capital_Encomenda, E.Interior_Encomenda)
                Case Else
                    Dim Faixa = E.Frete_Peso.OrderBy(Function(X) X.Peso_Inicial).FirstOrDefault(Function(X) Peso >= X.Peso_Inicial AndAlso Peso <= X.Peso_Final)
                    If Faixa Is Nothing Then Continue For
                    Valor = Faixa.Valor_Primeiro + Adicionais * Faixa.Valor_Adicional
            End Select
            Dim Transportadora = Transportadoras.FirstOrDefault(Function(T) T.Ordem_Frete = F.Ordem)
            Linhas.Add(New View_Frete_Simples With {.Ordem = F.Ordem, .Codigo_Frete = F.Codigo, .Nome = F.Nome, .Tipo_Transporte = F.Tipo_Transporte,
                                                    .Ordem_Frete = If(Transportadora Is Nothing, 0, Transportadora.Ordem_Frete), .Valor_Frete = Valor})
        Next
        Return Linhas
    End Function

    ''' <summary>The delivery's row; the state and city typed in it or found by CEP change the freight list (Linhas_Frete).</summary>
    Public Overrides Property Linha As Movimento_Entrega
        Get
            Return MyBase.Linha
        End Get
        Set(value As Movimento_Entrega)
            If MyBase.Linha IsNot Nothing Then RemoveHandler MyBase.Linha.PropertyChanged, AddressOf Linha_PropertyChanged
            MyBase.Linha = value
            If value IsNot Nothing Then AddHandler value.PropertyChanged, AddressOf Linha_PropertyChanged
        End Set
    End Property

    Private Sub Linha_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "Estado" OrElse e.PropertyName = "Cidade" Then Envia_Propriedade_Alterada("Linhas_Frete")
    End Sub

    ''' <summary>
    ''' The freight list follows the address (Linha), the weight and the items (announced by the screen as Quantidade_Itens,
    ''' Peso_Itens); the weight shown follows the movement whose delivery is read (Linha).
    ''' </summary>
    Public Overrides Sub Envia_Propriedade_Alterada(Optional Propriedade As String = Nothing)
        MyBase.Envia_Propriedade_Alterada(Propriedade)
        If Propriedade = "Linha" Then MyBase.Envia_Propriedade_Alterada("Peso")
        If Propriedade = "Linha" OrElse Propriedade = "Peso" OrElse Propriedade = "Quantidade_Itens" OrElse Propriedade = "Peso_Itens" Then MyBase.Envia_Propriedade_Alterada("Linhas_Frete")
    End Sub

    ''' <summary>Whether the movement is to be delivered (an address was chosen).</summary>
    Public Function Possui_Entrega() As Boolean
        Return Linha IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Linha.Tipo_Endereco)
    End Function

    ''' <summary>Reads the delivery of the movement, a new one when it has none or is not written yet (Pesquisas_Concluidas tells the screen).</summary>
    Public Overloads Sub Pesquisar(Ordem_Movimento As Integer)
        If Ordem_Movimento = 0 OrElse Not Acha1(Function(E) E.Ordem_Movimento = Ordem_Movimento, Nothing, True) Then
            Nova_Linha()
            Linha.Ordem_Movimento = Ordem_Movimento
        End If
        Detalhe_Transportadora.Valor_Salvar = If(Linha.Ordem_Transportadora = 0, Nothing, CObj(Linha.Ordem_Transportadora))
        RaiseEvent Pesquisas_Concluidas()
    End Sub

    ''' <summary>Copies the customer's main or delivery address (Linha.Tipo_Endereco) into the delivery.</summary>
    Public Sub Atualiza_Endereco()
        If Linha Is Nothing Then Nova_Linha()
        Dim Cliente = _Controlador_Movimento.Controlador_Cli_For.Linha
        If Cliente Is Nothing Then Exit Sub
        If Linha.Tipo_Endereco = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Endereco_Entrega.Entrega)) Then
            Linha.Endereco = Cliente.Endereco_Entr : Linha.Numero = "" : Linha.Complemento = ""
            Linha.Bairro = Cliente.Bairro_Entr : Linha.CEP = Cliente.CEP_Entr
            Linha.Cidade = Cliente.Cidade_Entr : Linha.Estado = Cliente.Estado_Entr
        ElseIf Linha.Tipo_Endereco = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Endereco_Entrega.Principal)) Then
            Linha.Endereco = Cliente.Endereco : Linha.Numero = Cliente.Numero : Linha.Complemento = Cliente.Complemento
            Linha.Bairro = Cliente.Bairro : Linha.CEP = Cliente.CEP
            Linha.Cidade = Cliente.Cidade : Linha.Estado = Cliente.Estado
        End If
        Envia_Propriedade_Alterada("Linha")
    End Sub

    ''' <summary>Drops the transport and freight chosen.</summary>
    Public Sub Limpa_Frete()
        If Linha IsNot Nothing Then
            Linha.Ordem_Frete = 0
            Linha.Ordem_Transporte = 0
            Linha.Valor_Frete = 0
        End If
        Transporte_Selecionado = Nothing
        Envia_Propriedade_Alterada("Valor_Frete_Selecionado")
    End Sub

    ''' <summary>Puts the delivery's freight in the movement, shared among its products (Configurar_Impostos_Itens), and shows the totals.</summary>
    Public Sub Gravar_Dados_Movimento()
        If _Controlador_Movimento.Linha Is Nothing OrElse Linha Is Nothing Then Exit Sub
        _Controlador_Movimento.Linha.Frete_Valor_Somado = Linha.Valor_Frete
        _Controlador_Movimento.Controlador_Itens.Configurar_Impostos_Itens()
        _Controlador_Movimento.Carregar_Totais_Tela_Movimento()
    End Sub

    ''' <summary>Writes the delivery tied to the movement.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha Is Nothing OrElse _Controlador_Movimento.Linha Is Nothing Then Exit Sub
        Linha.Ordem_Movimento = _Controlador_Movimento.Linha.Ordem
        MyBase.Gravar_Linha()
    End Sub

#Region "Transportadora do cliente"
    ''' <summary>The carrier linked to the customer/supplier of the key (the carrier registered with it, Frete_Transportadora.Ordem_Cli_For; 0 when none).</summary>
    Public Function Existe_Transportadora_Atraves_Cli_For(Ordem_Cli_For As Integer) As Integer
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Return Contexto.Set(Of Frete_Transportadora)().Where(Function(T) T.Ordem_Cli_For = Ordem_Cli_For).Select(Function(T) T.Ordem_Frete).FirstOrDefault()
        End Using
    End Function

    ''' <summary>
    ''' Registers a carrier of the customer/supplier of the key (the carriers' register, of the next code, with his name,
    ''' documents and address and him as its customer), makes it his carrier and the delivery's; the error met, or "" when done.
    ''' </summary>
    Public Function Buscar_Transportadora_Erro(Ordem_Cli_For As Integer) As Task(Of String)
        Try
            Dim Cadastro As New Classe_Frete_Transportadora(False)
            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                Dim Pessoa = Contexto.Set(Of Cli_For)().FirstOrDefault(Function(C) C.Ordem = Ordem_Cli_For)
                If Pessoa Is Nothing Then Return Task.FromResult("Cliente/Fornecedor não encontrado.")
                Cadastro.Nova_Linha()
                Cadastro.Proximo_Codigo(Cadastro.Tipo_Transporte)
                Cadastro.Linha.Nome = Pessoa.Nome
                JaltaRio_Funcoes.Objetos.Transfere_Dados(Pessoa, Cadastro.Controlador_Transportadora.Linha, Somente:={"Fisica_Juridica", "CPF", "CNPJ", "CEP", "Endereco", "Numero", "Complemento", "Bairro", "Cidade", "Estado"})
                Cadastro.Controlador_Transportadora.Linha.Ordem_Cli_For = Pessoa.Ordem
                Cadastro.Gravar_Linha()
                Pessoa.Ordem_Transportadora = Cadastro.Linha.Ordem
                Contexto.SaveChanges()
            End Using
            Detalhe_Transportadora.Valor_Salvar = Cadastro.Linha.Ordem
            Return Task.FromResult("")
        Catch ex As Exception
            Return Task.FromResult(ex.Message)
        End Try
    End Function
#End Region

End Class
