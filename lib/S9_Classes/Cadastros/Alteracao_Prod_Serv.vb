Imports S9_Classe_Dados

''' <summary>
''' One bulk change of products: the filters (0: any) and the new value of the change chosen.
''' </summary>
Public Class Alteracao_Prod_Serv
    Public Property Ordem_Classe As Integer
    Public Property Ordem_Subclasse As Integer
    Public Property Ordem_Grupo As Integer
    Public Property Ordem_Familia As Integer
    Public Property Ordem_Fabricante As Integer
    Public Property Ordem_NCM As Integer
    Public Property Alteracao As String
    Public Property Novo_Perc_Lucro As Decimal
    Public Property Novo_NCM As Integer
    Public Property Nova_Classe_Imposto_Saida As Integer
    Public Property Nova_Classe_Imposto_Entrada As Integer

    ''' <summary>The products of Consulta the filters find that are not yet at the new value.</summary>
    Public Function Filtrar(Consulta As IQueryable(Of Prod_Serv)) As IQueryable(Of Prod_Serv)
        If Ordem_Classe <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Classe = Ordem_Classe)
        If Ordem_Subclasse <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Subclasse = Ordem_Subclasse)
        If Ordem_Grupo <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Grupo = Ordem_Grupo)
        If Ordem_Familia <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Familia = Ordem_Familia)
        If Ordem_Fabricante <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_Fabricante = Ordem_Fabricante)
        If Ordem_NCM <> 0 Then Consulta = Consulta.Where(Function(P) P.Ordem_NCM = Ordem_NCM)

        Select Case Alteracao
            Case Classe_ProdServ_Alteracoes.Alteracao_Lucro
                Dim Novo = Novo_Perc_Lucro
                Consulta = Consulta.Where(Function(P) P.Perc_Lucro <> Novo)
            Case Classe_ProdServ_Alteracoes.Alteracao_NCM
                Dim Novo = Novo_NCM
                Consulta = Consulta.Where(Function(P) P.Ordem_NCM <> Novo)
            Case Classe_ProdServ_Alteracoes.Alteracao_Classe_Imposto
                Dim Saida = Nova_Classe_Imposto_Saida
                Dim Entrada = Nova_Classe_Imposto_Entrada
                Consulta = Consulta.Where(Function(P) (Saida <> 0 AndAlso P.Ordem_Classe_Imposto_Saida <> Saida) OrElse
                                                      (Entrada <> 0 AndAlso P.Ordem_Classe_Imposto_Entrada <> Entrada))
        End Select
        Return Consulta
    End Function

    ''' <summary>Gives the product the new value (a blank tax class leaves its own).</summary>
    Public Sub Aplicar(Produto As Prod_Serv)
        Select Case Alteracao
            Case Classe_ProdServ_Alteracoes.Alteracao_Lucro
                Produto.Perc_Lucro = Novo_Perc_Lucro
            Case Classe_ProdServ_Alteracoes.Alteracao_NCM
                Produto.Ordem_NCM = Novo_NCM
            Case Classe_ProdServ_Alteracoes.Alteracao_Classe_Imposto
                If Nova_Classe_Imposto_Saida <> 0 Then Produto.Ordem_Classe_Imposto_Saida = Nova_Classe_Imposto_Saida
                If Nova_Classe_Imposto_Entrada <> 0 Then Produto.Ordem_Classe_Imposto_Entrada = Nova_Classe_Imposto_Entrada
        End Select
    End Sub
End Class
