Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados

''' <summary>The stock counts not concluded yet (the open counts notice), by number.</summary>
Public Class Classe_Aviso_Contagens_Abertas
    Inherits Classe_Aviso_Lista(Of Contagem_Estoque)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Concluida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Contagem.Concluida))
        Return Contexto_Pesquisa.Set(Of Contagem_Estoque)().Where(Function(C) C.Situacao <> Concluida).OrderBy(Function(C) C.Numero)
    End Function

End Class
