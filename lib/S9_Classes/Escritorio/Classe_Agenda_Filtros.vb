Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filter of the agenda search: the area of the entries, which each user keeps per branch
''' (Configuracoes_Filtros of the screen "Agenda"; no area lists them all).
''' </summary>
Public Class Classe_Agenda_Filtros
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_Filial_Atual(), Ordem_Usuario_Atual(), "Agenda", "", True)
        Dim Area = CInt(Val(If(Valor_Campo("Ordem_Area", 0), 0)))
        If Area <> 0 Then Detalhe_Areas.Valor_Salvar = Area
        AddHandler Detalhe_Areas.Valor_SalvarChanged, Sub() Valor_Campo("Ordem_Area") = Ordem_Area.ToString()
    End Sub

    Public ReadOnly Property Detalhe_Areas As New Detalhes_Sub_Tabela(Of Agenda_Areas)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Ordem_Area As Integer
        Get
            Return CInt(Val(If(Detalhe_Areas.Valor_Salvar, 0)))
        End Get
    End Property

    ''' <summary>Clears the area (Gravar_Lista writes it).</summary>
    Public Sub Limpar_Propriedades()
        Detalhe_Areas.Valor_Salvar = Nothing
    End Sub

End Class
