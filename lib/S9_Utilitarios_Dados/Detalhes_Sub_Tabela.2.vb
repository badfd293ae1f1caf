Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' A code field bound to a row of another table T: Valor_Chave is the code typed or shown
''' (Campo_Chave of T), Valor_Detalhe the text shown beside it (Campo_Detalhe), Valor_Salvar the
''' key the edited row stores (Campo_Salvar, usually Ordem) and Linha_Detalhe the row found.
''' Setting Valor_Chave or Valor_Salvar looks the row up and fills the other values, unless
''' Desabilita_Buscas is set (the caller then fills them itself). Selecionar opens the basic
''' search over T to choose the row. TAlvo is the type of the row the key belongs to.
''' </summary>
Public Class Detalhes_Sub_Tabela(Of T As Class, TAlvo)
    Inherits Detalhes_Sub_Tabela
    Implements ICadastro_Basico

    ''' <summary>The condition every row looked up or listed must meet.</summary>
    Public Property Filtro As Linq.Expressions.Expression(Of Func(Of T, Boolean))
    ''' <summary>The database model the rows are read with.</summary>
    Public Property Modelo As S9DbContext.Modelo_Base = S9DbContext.Modelo_Base.Principal

    Private _Linha_Detalhe As T

    Private ReadOnly Property Cadastro_Campo_Chave As String Implements ICadastro_Basico.Campo_Chave
        Get
            Return Campo_Chave
        End Get
    End Property

    Private ReadOnly Property Cadastro_Campo_Detalhe As String Implements ICadastro_Basico.Campo_Detalhe
        Get
            Return Campo_Detalhe
        End Get
    End Property

    Public Sub New(Conexao As String, Campo_Chave As String, Campo_Detalhe As String, Campo_Salvar As String,
                   Optional Valor_Maximo As Decimal = 0,
                   Optional Filtro As Linq.Expressions.Expression(Of Func(Of T, Boolean)) = Nothing,
                   Optional Campo_Adicional As String = "",
                   Optional Modelo As Object = Nothing)
        MyBase.New(Conexao, Campo_Chave, Campo_Detalhe, Campo_Salvar, Valor_Maximo, Campo_Adicional)
        Me.Filtro = Filtro
        If TypeOf Modelo Is S9DbContext.Modelo_Base Then Me.Modelo = CType(Modelo, S9DbContext.Modelo_Base)
    End Sub

#Region "Valores"

    Public Property Linha_Detalhe As T
        Get
            Return _Linha_Detalhe
        End Get
        Set(value As T)
            _Linha_Detalhe = value
            Avisar("Linha_Detalhe")
            Avisar("RegistroSelecionadoPesquisa")
        End Set
    End Property

    ''' <summary>The row chosen from a list of rows of T (a combo box): its key, code and text fill the values.</summary>
    Public Property RegistroSelecionadoPesquisa As T
        Get
            Return _Linha_Detalhe
        End Get
        Set(value As T)
            Preencher(value, True)
            Preencher(value, False)
        End Set
    End Property

    Protected Overrides Sub Definir_Linha(Linha As Object)
        Linha_Detalhe = DirectCast(Linha, T)
    End Sub

    Protected Overrides Function Procurar(Campo As String, Valor As Object) As Object
        Return Buscar(Campo, Valor)
    End Function

    ''' <summary>The row of T (meeting Filtro) whose Campo equals Valor, or Nothing.</summary>
    Public Function Buscar(Campo As String, Valor As Object) As T
        Dim Condicao = Igual(Of T)(Campo, Valor)
        If Condicao Is Nothing Then Return Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Modelo:=Modelo)
                Return Filtrar(Contexto.Set(Of T)().AsNoTracking(), Filtro, Condicao).FirstOrDefault()
            End Using
        Catch ex As Exception
            Mensagem_Erro = ex.Message
            Return Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Opens the basic search over T (meeting Filtro and the filters given); the row chosen fills
    ''' the values, raises Selecionar_Selecionou_Entidade and focuses Retorno_Foco; cancelling
    ''' focuses Controle_Retorno.
    ''' </summary>
    Public Sub Selecionar(Tela_Raiz As Panel,
                          Tela_Em_Si As UIElement,
                          titulo_form_de_busca As String,
                          Optional Retorno_Foco As UIElement = Nothing,
                          Optional controle_ref_tamanho As FrameworkElement = Nothing,
                          Optional Texto_Busca_Inicial As String = "",
                          Optional Filtro_Inicial As Linq.Expressions.Expression(Of Func(Of T, Boolean)) = Nothing,
                          Optional Filtro As Linq.Expressions.Expression(Of Func(Of T, Boolean)) = Nothing,
                          Optional Campos As String() = Nothing,
                          Optional Campo_Texto As String = "",
                          Optional Colunas_Visiveis As String() = Nothing,
                          Optional Larguras As Double() = Nothing,
                          Optional margem_form_de_busca As Thickness = Nothing,
                          Optional Controle_Retorno As UIElement = Nothing,
                          Optional Selecao_Multipla As Boolean = False,
                          Optional Permitir_Visoes As Boolean = False,
                          Optional Estilo_Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                          Optional Colunas As IEnumerable(Of DataGridColumn) = Nothing,
                          Optional Tamanho_Celula As Integer = 0,
                          Optional Pesquisa_Inicial_Auto As Boolean = True,
                          Optional Mostrar_Botao_Selecionar As Boolean = True,
                          Optional Permite_Arrastar As Boolean = True,
                          Optional Texto_Aviso As String = "",
                          Optional Valor_Inicial_Busca As String = Nothing,
                          Optional Texto_Inicial As String = Nothing,
                          Optional Valor_Busca As String = Nothing,
                          Optional Selecionado_Inicial As String = Nothing,
                          Optional Top_Preenchimento_Automatico As Boolean? = Nothing,
                          Optional Margem_Tela As Thickness? = Nothing,
                          Optional Margem_Tela_Selecao As Thickness? = Nothing,
                          Optional Margens_Topo_Base As Thickness? = Nothing,
                          Optional Margem As Thickness? = Nothing,
                          Optional Descricao_Expander As String = Nothing,
                          Optional Componente_Filtrar As UIElement = Nothing,
                          Optional Tela_Filha As UIElement = Nothing,
                          Optional Acao_Obter_Foco As UIElement = Nothing,
                          Optional Retorno_Foco_Cancelamento As UIElement = Nothing,
                          Optional Retorno_Foco_Cancelado As UIElement = Nothing,
                          Optional Control_Foco_Cancelamento As UIElement = Nothing,
                          Optional Botao_Direito As UIElement = Nothing,
                          Optional Where_Extra As Linq.Expressions.Expression(Of Func(Of T, Boolean)) = Nothing,
                          Optional Lista_Colunas As String() = Nothing,
                          Optional Campos_Retorno As String() = Nothing,
                          Optional Campos_Like As String() = Nothing,
                          Optional Estilo_Popup As Ambiente.Estilo_Borda_Fundo_Modulos? = Nothing)
        If Somente_Leitura OrElse Tela_Raiz Is Nothing Then Exit Sub

        ' The screens name some arguments in other ways; each takes the place of its argument above.
        Texto_Busca_Inicial = If(Valor_Inicial_Busca, If(Texto_Inicial, If(Valor_Busca, If(Selecionado_Inicial, Texto_Busca_Inicial))))
        If Top_Preenchimento_Automatico.HasValue Then Pesquisa_Inicial_Auto = Top_Preenchimento_Automatico.Value
        margem_form_de_busca = If(Margem_Tela, If(Margem_Tela_Selecao, If(Margens_Topo_Base, If(Margem, margem_form_de_busca))))
        Texto_Aviso = If(Descricao_Expander, Texto_Aviso)
        Controle_Retorno = If(Componente_Filtrar, If(Tela_Filha, If(Acao_Obter_Foco, If(Retorno_Foco_Cancelamento, If(Retorno_Foco_Cancelado, If(Control_Foco_Cancelamento, If(Botao_Direito, Controle_Retorno)))))))
        Filtro = E_Tambem(Filtro, Where_Extra)
        Colunas_Visiveis = If(Lista_Colunas, If(Campos_Retorno, If(Campos_Like, Colunas_Visiveis)))
        If Estilo_Popup.HasValue Then Estilo_Borda_Fundo_Modulo = Estilo_Popup.Value

        If Campos Is Nothing Then Campos = {Campo_Detalhe, Campo_Chave, Campo_Salvar}.Where(Function(C) Not String.IsNullOrEmpty(C)).Distinct().ToArray()
        If Colunas_Visiveis Is Nothing AndAlso Colunas Is Nothing Then Colunas_Visiveis = {"Nome", "Código"}.Take(Math.Min(2, Campos.Length)).ToArray()

        Dim Busca As New Tela_Busca_Basicos(Of T, T)(Tela_Raiz, Tela_Em_Si, titulo_form_de_busca, Retorno_Foco, controle_ref_tamanho,
                                                   Texto_Busca_Inicial, Filtro_Inicial, E_Tambem(Me.Filtro, Filtro), Campos,
                                                   If(String.IsNullOrEmpty(Campo_Texto), "", Campo_Texto), Colunas_Visiveis, Larguras,
                                                   margem_form_de_busca, Controle_Retorno, Selecao_Multipla, Permitir_Visoes, Colunas, Nothing,
                                                   Estilo_Borda_Fundo_Modulo, Tamanho_Celula, Pesquisa_Inicial_Auto, Mostrar_Botao_Selecionar,
                                                   True, Texto_Aviso, Nothing, Modelo, Nothing)
        AddHandler Busca.Selecionou_Entidade, Sub(Linhas As List(Of T))
                                                  If Linhas Is Nothing OrElse Linhas.Count = 0 Then Exit Sub
                                                  Escolher(Linhas(0))
                                                  Avisar_Selecao()
                                              End Sub
    End Sub

    ''' <summary>
    ''' With Direto, makes the row of the code Valor (Campo_Chave) the chosen one without opening the search (the
    ''' values are filled as when the code is typed); otherwise opens the search with Valor typed.
    ''' </summary>
    Public Sub Selecionar(Tela_Raiz As Panel, Tela_Em_Si As UIElement, titulo_form_de_busca As String, Retorno_Foco As UIElement, Direto As Boolean, Valor As Object)
        If Not Direto Then
            Selecionar(Tela_Raiz, Tela_Em_Si, titulo_form_de_busca, Retorno_Foco, controle_ref_tamanho:=Nothing, Texto_Busca_Inicial:=If(Valor Is Nothing, "", Valor.ToString()))
            Exit Sub
        End If
        If Somente_Leitura Then Exit Sub
        Valor_Chave = Valor
    End Sub

    ''' <summary>
    ''' Makes the row whose key (Campo_Salvar) is Valor the chosen one, as a selection in the search does; with no such row
    ''' the values are cleared.
    ''' </summary>
    Public Sub Selecao_Concluida(Valor As Object)
        Dim Linha = Buscar(Campo_Salvar, Valor)
        If Linha Is Nothing Then
            Valor_Salvar = Nothing
            Exit Sub
        End If
        Escolher(Linha)
        Avisar_Selecao()
    End Sub

    Private Shared Function E_Tambem(A As Linq.Expressions.Expression(Of Func(Of T, Boolean)), B As Linq.Expressions.Expression(Of Func(Of T, Boolean))) As Linq.Expressions.Expression(Of Func(Of T, Boolean))
        If A Is Nothing Then Return B
        If B Is Nothing Then Return A
        Dim Corpo_B = New Troca_Parametro(B.Parameters(0), A.Parameters(0)).Visit(B.Body)
        Return Linq.Expressions.Expression.Lambda(Of Func(Of T, Boolean))(Linq.Expressions.Expression.AndAlso(A.Body, Corpo_B), A.Parameters(0))
    End Function

    Private Class Troca_Parametro
        Inherits ExpressionVisitor
        Private ReadOnly _De As ParameterExpression, _Para As ParameterExpression
        Public Sub New(De As ParameterExpression, Para As ParameterExpression)
            _De = De
            _Para = Para
        End Sub
        Protected Overrides Function VisitParameter(node As ParameterExpression) As Linq.Expressions.Expression
            Return If(node Is _De, _Para, MyBase.VisitParameter(node))
        End Function
    End Class

#Region "Cadastro básico"

    Private _Contexto_Cadastro As S9DbContext

    ''' <summary>The context the register edits in (opened on first use).</summary>
    Private ReadOnly Property Contexto_Cadastro As S9DbContext
        Get
            If _Contexto_Cadastro Is Nothing Then _Contexto_Cadastro = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Modelo:=Modelo)
            Return _Contexto_Cadastro
        End Get
    End Property

    ''' <summary>
    ''' Opens the basic register of T (Tela: UC_Cadastro_Basico_Inativo or a variant) in its window
    ''' (Tela_Cadastro_Basicos) over Tela_Raiz, to add and edit rows; closing it focuses Controle_Foco. Tamanho_Nome: the longest name;
    ''' Selecionar_Ao_Gravar: the row selected when saving becomes the chosen row; Largura: the
    ''' register's width (0: automatic).
    ''' </summary>
    Public Sub Cadastro_Basico(Tela_Raiz As Panel, Tela_Em_Si As UIElement, Tela As UserControl, Titulo As String,
                               Optional Controle_Foco As UIElement = Nothing,
                               Optional Tamanho_Nome As Integer = 25,
                               Optional Selecionar_Ao_Gravar As Boolean = False,
                               Optional Estilo_Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                               Optional Largura As Integer = 0)
        If Somente_Leitura OrElse Tela_Raiz Is Nothing OrElse Tela Is Nothing Then Exit Sub

        If _Contexto_Cadastro IsNot Nothing Then _Contexto_Cadastro.Dispose()
        _Contexto_Cadastro = Nothing
        If Largura > 0 Then Tela.Width = Largura
        Tela.DataContext = Me
        Dim Janela As New Tela_Cadastro_Basicos(Tela)

        Dim Fechar As Action = Sub()
                                   S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Janela, 250, 0, True,
                                                                            Sub()
                                                                                If _Contexto_Cadastro IsNot Nothing Then _Contexto_Cadastro.Dispose()
                                                                                _Contexto_Cadastro = Nothing
                                                                                If Controle_Foco IsNot Nothing Then Controle_Foco.Focus()
                                                                            End Sub)
                               End Sub
        Dim Registro = TryCast(Tela, UC_Cadastro_Basico_Inativo)
        If Registro IsNot Nothing Then
            Registro.Carregar(Me, Titulo, Tamanho_Nome, Selecionar_Ao_Gravar)
            AddHandler Registro.Fechou, Sub() Fechar()
        End If

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Janela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, New Thickness(100, 40, 100, 40))
    End Sub

    Private Function Listar_Cadastro() As IList Implements ICadastro_Basico.Listar_Cadastro
        Return OrderBy.Aplicar(Filtrar(Contexto_Cadastro.Set(Of T)(), Filtro), {New OrderBy(OrderBy.order.asc, Campo_Chave)}).ToList()
    End Function

    ''' <summary>The greatest numeric code of the table plus one.</summary>
    Public Function Proximo_Codigo() As Object
        Dim P = Propriedade(GetType(T), Campo_Chave)
        If P Is Nothing Then Return Nothing
        Dim Maior As Decimal = 0
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Modelo:=Modelo)
            For Each Linha In Contexto.Set(Of T)().AsNoTracking().ToList()
                Dim Valor = P.GetValue(Linha, Nothing)
                If Valor IsNot Nothing AndAlso IsNumeric(Valor) AndAlso CDec(Valor) > Maior Then Maior = CDec(Valor)
            Next
        End Using
        Dim Tipo = If(Nullable.GetUnderlyingType(P.PropertyType), P.PropertyType)
        Return Convert.ChangeType(Maior + 1, Tipo)
    End Function

    Private Function Nova_Linha_Cadastro(Com_Proximo_Codigo As Boolean) As Object Implements ICadastro_Basico.Nova_Linha_Cadastro
        Dim Linha = Activator.CreateInstance(GetType(T))
        If Com_Proximo_Codigo Then
            Dim P = Propriedade(GetType(T), Campo_Chave)
            If P IsNot Nothing AndAlso P.CanWrite Then P.SetValue(Linha, Proximo_Codigo(), Nothing)
        End If
        Return Linha
    End Function

    Private Sub Gravar_Cadastro(Linhas As IEnumerable) Implements ICadastro_Basico.Gravar_Cadastro
        For Each Linha As T In Linhas
            If Contexto_Cadastro.Entry(Linha).State = System.Data.Entity.EntityState.Detached Then Contexto_Cadastro.Set(Of T)().Add(Linha)
        Next
        Contexto_Cadastro.SaveChanges()
    End Sub

    Private Sub Escolher_Linha(Linha As Object) Implements ICadastro_Basico.Escolher_Linha
        Escolher(Linha)
        Avisar_Selecao()
    End Sub

#End Region

End Class
