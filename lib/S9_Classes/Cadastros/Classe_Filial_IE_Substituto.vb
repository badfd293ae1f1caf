Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The state registrations of a branch as ICMS tax substitute, one per state (table
''' Filiais_IE_Substituto): Pesquisar lists them (a registration taken from the list is deleted by
''' Gravar_Lista), Acha1 reads the one of a state, Gravar_Linha checks and writes it.
''' </summary>
Public Class Classe_Filial_IE_Substituto
    Inherits S9Classe_Dados(Of Filiais_IE_Substituto)

    Private _Ordem_Filial As Integer

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Editavel()
    End Sub

    ''' <summary>Lists the registrations of the branch Ordem_Filial by state.</summary>
    Public Overloads Sub Pesquisar(Ordem_Filial As Integer)
        _Ordem_Filial = Ordem_Filial
        Cancela_Alteracoes()
        Inicia_Lista_Editavel()
        For Each IE In Contexto_Lista.Set(Of Filiais_IE_Substituto)().Where(Function(F) F.Ordem_Filial = Ordem_Filial).OrderBy(Function(F) F.UF).ToList()
            Lista.Add(IE)
        Next
    End Sub

    ''' <summary>A new registration of the branch Ordem_Filial.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Filial As Integer)
        _Ordem_Filial = Ordem_Filial
        MyBase.Nova_Linha()
        Linha.Ordem_Filial = Ordem_Filial
        Linha.UF = ""
    End Sub

    ''' <summary>Reads the registration of the branch in the state UF.</summary>
    Public Overloads Function Acha1(UF As String) As Boolean
        Dim Filial = _Ordem_Filial
        Dim Estado = If(UF, "").Trim().ToUpperInvariant()
        Return Acha1(Function(F) F.Ordem_Filial = Filial AndAlso F.UF = Estado, Nothing, True)
    End Function

    ''' <summary>
    ''' Writes the registration. Throws Campo_Obrigatorio_Branco without state or registration and
    ''' Campo_Incorreto for a state the branch already has one in.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.UF) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("UF")
        If String.IsNullOrWhiteSpace(Linha.IE_Substituto) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("IE")
        Linha.UF = Linha.UF.Trim().ToUpperInvariant()
        Dim Filial = Linha.Ordem_Filial
        Dim Estado = Linha.UF
        Dim Ordem_Atual = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Contexto.Set(Of Filiais_IE_Substituto)().Any(Function(F) F.Ordem_Filial = Filial AndAlso F.UF = Estado AndAlso F.Ordem <> Ordem_Atual) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("UF", "A filial já tem inscrição de substituto tributário neste estado.")
            End If
        End Using
        MyBase.Gravar_Linha()
    End Sub

End Class
