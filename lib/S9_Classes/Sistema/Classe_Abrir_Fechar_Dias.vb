Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The days open for work in each branch (table View_Dias_Abertos): opening a day writes it for the branch chosen
''' (a day once open is not opened again), closing it removes it. The list shows the open days, the latest first.
''' </summary>
Public Class Classe_Abrir_Fechar_Dias
    Inherits S9Classe_Dados(Of View_Dias_Abertos)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Detalhe_Filial.Valor_SalvarChanged, Sub()
                                                           If Linha IsNot Nothing Then Linha.Ordem_Filial = CInt(Val(If(Detalhe_Filial.Valor_Salvar, 0)))
                                                       End Sub
        Nova_Linha()
    End Sub

    ''' <summary>The branch whose day is opened or closed.</summary>
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, View_Dias_Abertos)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Contexto_Pesquisa.Set(Of View_Dias_Abertos)().OrderByDescending(Function(D) D.Dia_Aberto).ThenBy(Function(D) D.Ordem_Filial)
    End Function

    ''' <summary>A new day to open, of the branch chosen.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Filial = CInt(Val(If(Detalhe_Filial.Valor_Salvar, 0)))
    End Sub

    ''' <summary>The day found becomes the current one, its branch shown.</summary>
    Public Overrides Function Acha1(Condicao As Linq.Expressions.Expression(Of Func(Of View_Dias_Abertos, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Achou = MyBase.Acha1(Condicao, Incluir, Novo_Contexto)
        If Achou Then Detalhe_Filial.Valor_Salvar = If(Linha.Ordem_Filial = 0, Nothing, CObj(Linha.Ordem_Filial))
        Return Achou
    End Function

    ''' <summary>A day needs its branch and date.</summary>
    Public Shared Sub Validar(Filial As Integer, Dia As Date?)
        If Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "Informe a filial.")
        If Not Dia.HasValue Then Throw New Campo_Obrigatorio_Branco("Data", "Informe o dia.")
    End Sub

    ''' <summary>Opens the day of the branch; refused when it is open already.</summary>
    Public Overrides Sub Gravar_Linha()
        Validar(Linha.Ordem_Filial, Linha.Dia_Aberto)
        Linha.Dia_Aberto = Linha.Dia_Aberto.Value.Date
        Dim Filial = Linha.Ordem_Filial, Dia = Linha.Dia_Aberto.Value, Ordem = Linha.Ordem
        If Contexto_Lista.Set(Of View_Dias_Abertos)().Any(Function(D) D.Ordem_Filial = Filial AndAlso D.Dia_Aberto = Dia AndAlso D.Ordem <> Ordem) Then
            Throw New Campo_Incorreto("Filial", "O dia " & Dia.ToString("dd/MM/yyyy") & " já está aberto para esta filial.")
        End If
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Closes the day of the branch (removes it); refused when that day is not open.</summary>
    Public Sub Fechar_Dia(Filial As Integer, Dia As Date?)
        Validar(Filial, Dia)
        Dim Data = Dia.Value.Date
        Dim Aberto = Contexto_Linha.Set(Of View_Dias_Abertos)().FirstOrDefault(Function(D) D.Ordem_Filial = Filial AndAlso D.Dia_Aberto = Data)
        If Aberto Is Nothing Then Throw New Campo_Incorreto("Filial/Data", "O dia " & Data.ToString("dd/MM/yyyy") & " não está aberto para esta filial.")
        Linha_Nova = False
        Linha = Aberto
        Apagar_Linha()
    End Sub

End Class
