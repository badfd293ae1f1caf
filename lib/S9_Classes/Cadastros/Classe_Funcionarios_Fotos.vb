Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The photos of the employees (table Funcionarios_Fotos, up to five per employee, position 0 the main one): Pesquisar
''' lists those of one employee; Configura_Foto gives one photo as the text the rows show (Foto_Imagem).
''' </summary>
Public Class Classe_Funcionarios_Fotos
    Inherits S9Classe_Dados(Of Funcionarios_Fotos)

    Private _Ordem_Funcionario As Integer

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Lists the photos of the employee, by position.</summary>
    Public Overloads Sub Pesquisar(Ordem_Funcionario As Integer, Atualizar As Boolean)
        _Ordem_Funcionario = Ordem_Funcionario
        Executa_Pesquisa(Contexto_Lista.Set(Of Funcionarios_Fotos)().Where(Function(F) F.Ordem_Funcionario = Ordem_Funcionario).OrderBy(Function(F) F.Posicao), 1, Atualizar, True)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = _Ordem_Funcionario
        Return Contexto_Pesquisa.Set(Of Funcionarios_Fotos)().Where(Function(F) F.Ordem_Funcionario = Ordem).OrderBy(Function(F) F.Posicao)
    End Function

    ''' <summary>The photo of the employee at the position (JPEG as base 64 text); "" when he has none there.</summary>
    Public Function Configura_Foto(Ordem_Funcionario As Integer, Posicao As Integer) As String
        If Ordem_Funcionario = 0 Then Return ""
        Dim Texto_Posicao = CStr(Posicao)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Imagem = Contexto.Set(Of Funcionarios_Fotos)().AsNoTracking().Where(Function(F) F.Ordem_Funcionario = Ordem_Funcionario AndAlso F.Posicao = Texto_Posicao).Select(Function(F) F.Imagem).FirstOrDefault()
            Return If(Imagem, "")
        End Using
    End Function

End Class
