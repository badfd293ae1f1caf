Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' A controller of data of one product (Ordem_Prod_Serv) that copies it to other products chosen by classification in
''' the product selection panel (IClasse_Base_Filtro_Prod_Serv): Filtra_Ordem_Prod_Serv lists, on another thread, the
''' products of the class, subclass, group, family, manufacturer and free search values chosen (none: any) other than
''' the product itself into Ordens_Filtradas, and raises Filtrou_Prod_Serv with how many there are.
''' </summary>
Public MustInherit Class Classe_Base_Filtro_Prod_Serv(Of Entidade As {Class, New})
    Inherits S9Classe_Dados(Of Entidade)
    Implements IClasse_Base_Filtro_Prod_Serv

    Public Event Filtrou_Prod_Serv(Qtde As Long) Implements IClasse_Base_Filtro_Prod_Serv.Filtrou_Prod_Serv

    Protected Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    ''' <summary>The product whose data these are (never among the products filtered).</summary>
    Public Property Ordem_Prod_Serv As Integer

    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem") Implements IClasse_Base_Filtro_Prod_Serv.Detalhe_Classe
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem") Implements IClasse_Base_Filtro_Prod_Serv.Detalhe_SubClasse
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem") Implements IClasse_Base_Filtro_Prod_Serv.Detalhe_Grupo
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem") Implements IClasse_Base_Filtro_Prod_Serv.Detalhe_Familia
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem") Implements IClasse_Base_Filtro_Prod_Serv.Detalhe_Fabricante
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem") Implements IClasse_Base_Filtro_Prod_Serv.Detalhe_Pesquisa1
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem") Implements IClasse_Base_Filtro_Prod_Serv.Detalhe_Pesquisa2
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem") Implements IClasse_Base_Filtro_Prod_Serv.Detalhe_Pesquisa3

    ''' <summary>The products found by the last Filtra_Ordem_Prod_Serv.</summary>
    Public ReadOnly Property Ordens_Filtradas As New List(Of Integer)

    ''' <summary>Why the last filtering failed ("" when it did not).</summary>
    Public Property Erro_Filtro As String = ""

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(IsNumeric(Detalhe.Valor_Salvar), CInt(Detalhe.Valor_Salvar), 0)
    End Function

    Public Async Sub Filtra_Ordem_Prod_Serv() Implements IClasse_Base_Filtro_Prod_Serv.Filtra_Ordem_Prod_Serv
        Dim Filtro = {Ordem_De(Detalhe_Classe), Ordem_De(Detalhe_SubClasse), Ordem_De(Detalhe_Grupo), Ordem_De(Detalhe_Familia), Ordem_De(Detalhe_Fabricante),
                      Ordem_De(Detalhe_Pesquisa1), Ordem_De(Detalhe_Pesquisa2), Ordem_De(Detalhe_Pesquisa3)}
        Dim Ignorar = Ordem_Prod_Serv
        Ordens_Filtradas.Clear()
        Erro_Filtro = ""
        Try
            Dim Ordens = Await Task.Run(Function()
                                            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                                Dim Achadas = Produtos_Da_Classificacao(Contexto.Set(Of Prod_Serv)(), Filtro, Ignorar).Select(Function(P) P.Ordem).ToList()
                                                Aplicar_Aos_Filtrados(Achadas)
                                                Return Achadas
                                            End Using
                                        End Function)
            Ordens_Filtradas.AddRange(Ordens)
        Catch ex As Exception
            Erro_Filtro = ex.Message
        End Try
        RaiseEvent Filtrou_Prod_Serv(Ordens_Filtradas.Count)
    End Sub

    ''' <summary>
    ''' What a controller does to the products found as soon as they are found (on the filtering thread); a controller
    ''' that asks first (the cost assistant) does it later from Ordens_Filtradas.
    ''' </summary>
    Protected Overridable Sub Aplicar_Aos_Filtrados(Ordens As List(Of Integer))
    End Sub

    ''' <summary>
    ''' The products of Consulta other than Ordem_Ignorar of the classification Filtro (orders of class, subclass, group,
    ''' family, manufacturer, search 1, 2 and 3; 0: any).
    ''' </summary>
    Public Shared Function Produtos_Da_Classificacao(Consulta As IQueryable(Of Prod_Serv), Filtro As Integer(), Ordem_Ignorar As Integer) As IQueryable(Of Prod_Serv)
        Dim Classe = Filtro(0), Subclasse = Filtro(1), Grupo = Filtro(2), Familia = Filtro(3), Fabricante = Filtro(4)
        Dim Pesquisa1 = Filtro(5), Pesquisa2 = Filtro(6), Pesquisa3 = Filtro(7)
        Consulta = Consulta.Where(Function(P) P.Ordem <> Ordem_Ignorar)
        If Classe <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Classe = Classe)
        If Subclasse <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Subclasse = Subclasse)
        If Grupo <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Grupo = Grupo)
        If Familia <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Familia = Familia)
        If Fabricante <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Fabricante = Fabricante)
        If Pesquisa1 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa1 = Pesquisa1)
        If Pesquisa2 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa2 = Pesquisa2)
        If Pesquisa3 <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Pesquisa3 = Pesquisa3)
        Return Consulta
    End Function

End Class
