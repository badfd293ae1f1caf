Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the card administrators search (Tela_Cartoes_Busca_Filtro): the kinds of card ticked (debit,
''' credit, voucher; none ticked: all), the brand and the branch the administrator is accepted in. Gravar_Lista keeps
''' them for the user; Limpar_Propriedades goes back to the defaults.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Administradora_Cartoes
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Bandeira As New Detalhes_Sub_Tabela(Of Bandeiras)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New(Carregar As Boolean)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, "Busca_Cartoes", "", Carregar)
        If Valor_Campo_Tipado("Ordem_Bandeira", 0) <> 0 Then Detalhe_Bandeira.Valor_Salvar = Valor_Campo_Tipado("Ordem_Bandeira", 0)
        If Valor_Campo_Tipado("Ordem_Filial", 0) <> 0 Then Detalhe_Filial.Valor_Salvar = Valor_Campo_Tipado("Ordem_Filial", 0)
        AddHandler Detalhe_Bandeira.Valor_SalvarChanged, Sub() Valor_Campo("Ordem_Bandeira") = CInt(Val(If(Detalhe_Bandeira.Valor_Salvar, 0)))
        AddHandler Detalhe_Filial.Valor_SalvarChanged, Sub() Valor_Campo("Ordem_Filial") = CInt(Val(If(Detalhe_Filial.Valor_Salvar, 0)))
    End Sub

    Public Property Tipo_Debito As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Debito", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Debito") = value
        End Set
    End Property

    Public Property Tipo_Credito As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Credito", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Credito") = value
        End Set
    End Property

    Public Property Tipo_Convenio As Boolean
        Get
            Return Valor_Campo_Tipado("Tipo_Convenio", False)
        End Get
        Set(value As Boolean)
            Valor_Campo("Tipo_Convenio") = value
        End Set
    End Property

    ''' <summary>Back to the defaults: every kind, brand and branch.</summary>
    Public Sub Limpar_Propriedades()
        Tipo_Debito = False
        Tipo_Credito = False
        Tipo_Convenio = False
        Detalhe_Bandeira.Inicializar()
        Detalhe_Filial.Inicializar()
        Valor_Campo("Ordem_Bandeira") = 0
        Valor_Campo("Ordem_Filial") = 0
    End Sub

    ''' <summary>The codes (Tipo) of the kinds of card ticked.</summary>
    Public Function Tipos_Marcados() As List(Of String)
        Dim Tipos As New List(Of String)
        If Tipo_Debito Then Tipos.Add(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cart_o_de_D_bito))
        If Tipo_Credito Then Tipos.Add(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cart_o_de_Cr_dito))
        If Tipo_Convenio Then Tipos.Add(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cart_o_de_Conv_nio))
        Return Tipos
    End Function

    ''' <summary>Narrows the administrators of the query by the filters set.</summary>
    Public Function Aplicar(Consulta As IQueryable(Of Administradoras_Cartao), Contexto As S9DbContext) As IQueryable(Of Administradoras_Cartao)
        Dim Tipos = Tipos_Marcados()
        If Tipos.Count > 0 Then Consulta = Consulta.Where(Function(A) Tipos.Contains(A.Tipo))
        Dim Bandeira = CInt(Val(If(Detalhe_Bandeira.Valor_Salvar, 0)))
        If Bandeira <> 0 Then Consulta = Consulta.Where(Function(A) A.Ordem_Bandeira = Bandeira)
        Dim Filial = CInt(Val(If(Detalhe_Filial.Valor_Salvar, 0)))
        If Filial <> 0 Then
            Dim Filiais = Contexto.Set(Of Administradoras_Cartao_Filial_Conta)()
            Consulta = Consulta.Where(Function(A) Filiais.Any(Function(F) F.Ordem_Administradora_Cartao = A.Ordem AndAlso F.Ordem_Filial = Filial))
        End If
        Return Consulta
    End Function

End Class
