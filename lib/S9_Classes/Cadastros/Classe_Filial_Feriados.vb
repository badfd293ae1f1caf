Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The holidays of a branch (table Feriados): Pesquisar lists them by date (a holiday taken from
''' the list is deleted by Gravar_Lista), Nova_Linha starts one, Gravar_Linha checks and writes it.
''' </summary>
Public Class Classe_Filial_Feriados
    Inherits S9Classe_Dados(Of Feriados)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Editavel()
    End Sub

    ''' <summary>Lists the holidays of the branch Ordem_Filial.</summary>
    Public Overloads Sub Pesquisar(Ordem_Filial As Integer)
        Cancela_Alteracoes()
        Inicia_Lista_Editavel()
        For Each Feriado In Contexto_Lista.Set(Of Feriados)().Where(Function(F) F.Ordem_Filial = Ordem_Filial).OrderBy(Function(F) F.Data_Feriado).ToList()
            Lista.Add(Feriado)
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    ''' <summary>A new holiday of the branch Ordem_Filial.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Filial As Integer)
        MyBase.Nova_Linha()
        Linha.Ordem_Filial = Ordem_Filial
        Linha.Data_Feriado = Date.Today
    End Sub

    ''' <summary>
    ''' Writes the holiday. Throws Campo_Obrigatorio_Branco without a description or date and Campo_Incorreto
    ''' for a date the branch already has as a holiday.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Descricao) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Descrição")
        Dim Filial = Linha.Ordem_Filial
        If Not Linha.Data_Feriado.HasValue Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data")
        Dim Data = Linha.Data_Feriado.Value.Date
        Dim Ordem_Atual = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Contexto.Set(Of Feriados)().Any(Function(F) F.Ordem_Filial = Filial AndAlso F.Data_Feriado = Data AndAlso F.Ordem <> Ordem_Atual) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Data", "Já existe um feriado nesta data.")
            End If
        End Using
        Linha.Data_Feriado = Data
        MyBase.Gravar_Linha()
    End Sub

End Class
