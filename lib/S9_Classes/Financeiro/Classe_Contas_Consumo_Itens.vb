Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The items of a consumption bill (table Contas_Consumo_Itens): description, value, CFOP, the nature of the
''' PIS/COFINS credit basis and the tax situations (CST) of ICMS, PIS and COFINS, all required.
''' </summary>
Public Class Classe_Contas_Consumo_Itens
    Inherits S9Classe_Dados(Of Contas_Consumo_Itens)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>A new item of the bill Ordem_Conta_Consumo.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Conta_Consumo As Integer)
        Nova_Linha()
        Linha.Ordem_Conta_Consumo = Ordem_Conta_Consumo
    End Sub

    ''' <summary>Reads the items of the bill Ordem_Conta_Consumo into Lista.</summary>
    Public Sub Carregar(Ordem_Conta_Consumo As Integer)
        If Ordem_Conta_Consumo = 0 Then
            Inicia_Lista_Nao_Editavel(Of Contas_Consumo_Itens)()
            Exit Sub
        End If
        Executa_Pesquisa(Contexto_Lista.Set(Of Contas_Consumo_Itens)().Where(Function(I) I.Ordem_Conta_Consumo = Ordem_Conta_Consumo).OrderBy(Function(I) I.Ordem), 1, True)
    End Sub

    ''' <summary>Raises Campo_Obrigatorio_Branco for the first field the item lacks.</summary>
    Public Sub Validar()
        If String.IsNullOrWhiteSpace(Linha.Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
        If Linha.Valor_Item <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor Item")
        If String.IsNullOrWhiteSpace(Linha.CFOP) Then Throw New Campo_Obrigatorio_Branco("CFOP")
        If String.IsNullOrWhiteSpace(Linha.Natureza_BC) Then Throw New Campo_Obrigatorio_Branco("Natureza Base Cálculo")
        If String.IsNullOrWhiteSpace(Linha.CST_ICMS) Then Throw New Campo_Obrigatorio_Branco("CST ICMS")
        If String.IsNullOrWhiteSpace(Linha.CST_PIS) Then Throw New Campo_Obrigatorio_Branco("CST PIS")
        If String.IsNullOrWhiteSpace(Linha.CST_COFINS) Then Throw New Campo_Obrigatorio_Branco("CST COFINS")
    End Sub

    ''' <summary>Checks the item (Validar) and writes it.</summary>
    Public Overrides Sub Gravar_Linha()
        Validar()
        MyBase.Gravar_Linha()
    End Sub

End Class
