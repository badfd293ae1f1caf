Imports System.Collections.ObjectModel
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The collection steps of one kind of account (Tipo) in a branch (Detalhe_Filial): the group
''' (Grupos_Passos_Cobranca) and its steps in order (Lista_Passos, Grupos_Passos_Cobranca_Itens). A step is added
''' only after the one before it is configured, up to Quantidade_Maxima_Passos; Gravar_Linha writes the group
''' and replaces its steps. Modificado tells the steps changed since they were read (Clona).
''' </summary>
Public Class Classe_Grupos_Passos_Cobranca
    Inherits S9Classe_Dados(Of Grupos_Passos_Cobranca)

    Public Const Quantidade_Maxima_Passos As Integer = 10

    ''' <summary>The e-mail layout created while a step is configured, to be linked to it (Efetuar_Alteracoes).</summary>
    Public Class Parametros_Passo
        ''' <summary>The step being configured.</summary>
        Public Property Passo As Grupos_Passos_Cobranca_Itens
        ''' <summary>The controller of the layout written (its Linha is the layout).</summary>
        Public Property Layout_Email_Passo As Object

        ''' <summary>Links the layout written to the step being configured.</summary>
        Public Sub Efetuar_Alteracoes()
            If Passo Is Nothing OrElse Layout_Email_Passo Is Nothing OrElse Layout_Email_Passo.Linha Is Nothing Then Exit Sub
            Passo.Ordem_Layout_Email = CInt(Layout_Email_Passo.Linha.Ordem)
        End Sub
    End Class

    Public Event Busca_Completa_Concluida()

    Private _Tipo As String
    Private _Modificado As Boolean
    Private _Lido As String = ""
    Private _Controlador_Permissoes As Permissoes_Passos_Cobranca

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Grupos_Passos_Cobranca)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Lista_Passos As New ObservableCollection(Of Grupos_Passos_Cobranca_Itens)
    Public ReadOnly Property Parametro As New Parametros_Passo

    ''' <summary>The kinds of account a group may be configured for.</summary>
    Public ReadOnly Property Tipos As Lista_Combo = Ex_Enumeradores.Listar(Of Tipos_Conta)(Nothing,
        Function(E) {Tipos_Conta.Carteira, Tipos_Conta.Boleto, Tipos_Conta.Carne, Tipos_Conta.Cheque, Tipos_Conta.Duplicata}.Contains(CType(E.Valor, Tipos_Conta)))

    ''' <summary>The kinds of step (those with a code).</summary>
    Public ReadOnly Property Tipos_Passo As Lista_Combo = Ex_Enumeradores.Listar(Of Passos_Cobranca)(Nothing, Function(E) TypeOf E.Codigo Is String)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The code (Grupos_Passos_Cobranca.Tipo) of the kind of account chosen.</summary>
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Public Property Modificado As Boolean
        Get
            Return _Modificado
        End Get
        Set(value As Boolean)
            SetProperty(_Modificado, value)
        End Set
    End Property

    Public ReadOnly Property Controlador_Permissoes As Permissoes_Passos_Cobranca
        Get
            If _Controlador_Permissoes Is Nothing Then
                _Controlador_Permissoes = New Permissoes_Passos_Cobranca(If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
            End If
            Return _Controlador_Permissoes
        End Get
    End Property

    Public ReadOnly Property Lista_Passos_Contagem As Integer
        Get
            Return Lista_Passos.Count
        End Get
    End Property

    Private ReadOnly Property Ordem_Filial As Integer
        Get
            Return If(Detalhe_Filial.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Filial.Valor_Salvar), 0, CInt(Detalhe_Filial.Valor_Salvar))
        End Get
    End Property

    ''' <summary>What the steps hold, to tell whether they changed.</summary>
    Private Function Assinatura() As String
        Return String.Join("|", Lista_Passos.Select(Function(P) String.Join(";", P.Tipo_Passo, P.Dias_Atraso, P.Descricao, P.Obrigatorio, P.Titulo, P.Mensagem_Carta,
                                                                              P.Margem_Superior, P.Margem_Inferior, P.Ordem_Layout_Email, P.Ordem_Protesto)))
    End Function

    ''' <summary>Keeps the steps as they are now as the ones read.</summary>
    Public Sub Clona()
        _Lido = Assinatura()
        Modificado = False
    End Sub

    ''' <summary>Modificado: the steps differ from those read.</summary>
    Public Sub Verifica_Modificado()
        Modificado = Assinatura() <> _Lido
    End Sub

    Private Sub Validar_Filial_Tipo()
        If Ordem_Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If String.IsNullOrEmpty(Tipo) Then Throw New Campo_Obrigatorio_Branco("Tipo")
    End Sub

    ''' <summary>
    ''' Reads the group of the branch and kind of account chosen (a new one when there is none) and its steps;
    ''' raises Campo_Obrigatorio_Branco (Filial, Tipo) without them, then Busca_Completa_Concluida.
    ''' </summary>
    Public Overloads Sub Acha1()
        Validar_Filial_Tipo()
        Dim Filial = Ordem_Filial
        Dim Codigo_Tipo = Tipo
        If Not Acha1(Function(G) G.Ordem_Filial = Filial AndAlso G.Tipo = Codigo_Tipo, Nothing, True) Then
            Nova_Linha()
            Linha.Ordem_Filial = Filial
            Linha.Tipo = Codigo_Tipo
        End If
        Lista_Passos.Clear()
        If Linha.Ordem <> 0 Then
            Dim Grupo = Linha.Ordem
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                For Each Passo In Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().Where(Function(P) P.Ordem_Grupo = Grupo).OrderBy(Function(P) P.Sequencia).ToList()
                    Lista_Passos.Add(Passo)
                Next
            End Using
        End If
        Envia_Propriedade_Alterada("Lista_Passos_Contagem")
        RaiseEvent Busca_Completa_Concluida()
    End Sub

    ''' <summary>Raises Campo_Obrigatorio_Branco when a step has no kind ("Tipo Passo") or is not configured ("Configuração").</summary>
    Private Shared Sub Validar_Passo(Passo As Grupos_Passos_Cobranca_Itens)
        If String.IsNullOrEmpty(Passo.Tipo_Passo) Then Throw New Campo_Obrigatorio_Branco("Tipo Passo", "Escolha o tipo do passo.")
        If Passo.Dias_Atraso <= 0 OrElse String.IsNullOrWhiteSpace(Passo.Descricao) Then Throw New Campo_Obrigatorio_Branco("Configuração", "Configure o passo.")
    End Sub

    ''' <summary>
    ''' Adds a step after the last one, which must have a kind and be configured (Campo_Obrigatorio_Branco);
    ''' Quantidade_Maxima_Itens_Lista past Quantidade_Maxima_Passos.
    ''' </summary>
    Public Sub Adiciona_Item_Lista()
        If Linha Is Nothing Then Validar_Filial_Tipo()
        If Lista_Passos.Count >= Quantidade_Maxima_Passos Then Throw New Quantidade_Maxima_Itens_Lista("Passos", Quantidade_Maxima_Passos)
        If Lista_Passos.Count > 0 Then Validar_Passo(Lista_Passos.Last())
        Lista_Passos.Add(New Grupos_Passos_Cobranca_Itens With {.Sequencia = Lista_Passos.Count + 1, .Tipo_Passo = ""})
        Envia_Propriedade_Alterada("Lista_Passos_Contagem")
    End Sub

    ''' <summary>Removes the last step.</summary>
    Public Sub Remove_Item_Lista()
        If Lista_Passos.Count = 0 Then Exit Sub
        Lista_Passos.RemoveAt(Lista_Passos.Count - 1)
        Envia_Propriedade_Alterada("Lista_Passos_Contagem")
    End Sub

    Public Sub Apagar_Todos()
        Lista_Passos.Clear()
        Envia_Propriedade_Alterada("Lista_Passos_Contagem")
    End Sub

    ''' <summary>
    ''' The days overdue after which the step before Passo is taken (0 for the first), which Passo must pass. The
    ''' step asked about is the one being configured (Parametro.Passo).
    ''' </summary>
    Public Function Dia_Atraso_Passo_Anterior(Passo As Grupos_Passos_Cobranca_Itens) As Integer
        Parametro.Passo = Passo
        Dim Indice = Lista_Passos.IndexOf(Passo)
        Return If(Indice > 0, Lista_Passos(Indice - 1).Dias_Atraso, 0)
    End Function

    ''' <summary>Empties the screen: no kind, no group, no steps.</summary>
    Public Sub Limpar()
        Tipo = Nothing
        Linha = Nothing
        Lista_Passos.Clear()
        Clona()
        Envia_Propriedade_Alterada("Lista_Passos_Contagem")
    End Sub

    ''' <summary>
    ''' Checks the group (Filial, Tipo) and each step (Tipo Passo, Configuração; days growing from one step to the
    ''' next, field Dias Atraso), writes it and puts its steps in place of those it had.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Validar_Filial_Tipo()
        If Linha Is Nothing Then Throw New Campo_Obrigatorio_Branco("Tipo")
        For Indice = 0 To Lista_Passos.Count - 1
            Validar_Passo(Lista_Passos(Indice))
            If Indice > 0 AndAlso Lista_Passos(Indice).Dias_Atraso <= Lista_Passos(Indice - 1).Dias_Atraso Then
                Throw New Campo_Incorreto("Dias Atraso", "Cada passo deve vir mais dias depois do vencimento que o anterior.")
            End If
        Next
        Linha.Ordem_Filial = Ordem_Filial
        Linha.Tipo = Tipo
        MyBase.Gravar_Linha()
        Dim Grupo = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Passos = Contexto.Set(Of Grupos_Passos_Cobranca_Itens)()
            Passos.RemoveRange(Passos.Where(Function(P) P.Ordem_Grupo = Grupo).ToList())
            For Indice = 0 To Lista_Passos.Count - 1
                Dim Passo = Classe_Configuracoes_Individuais_Cobranca.Copiar(Lista_Passos(Indice))
                Passo.Ordem = 0
                Passo.Ordem_Grupo = Grupo
                Passo.Sequencia = Indice + 1
                Passos.Add(Passo)
            Next
            Contexto.SaveChanges()
        End Using
        Clona()
    End Sub

End Class
