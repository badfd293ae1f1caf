Imports S9_Ambiente.Enumerador

Partial Public Module Funcoes_Util_Dados

    ''' <summary>
    ''' Brackets a screen's action in the general log: called without Via it writes the start (Abrir) and returns a new
    ''' Via, the mark that ties the pair; called again with that Via it writes the end (Abriu). The employee is the one
    ''' given (0: the current one).
    ''' </summary>
    Public Function GravarLogVia(Tela As Tela_Origem_Logs, Ordem_Funcionario As Integer, Optional Via As Guid = Nothing) As Guid
        Dim Inicio = Via = Guid.Empty
        If Inicio Then Via = Guid.NewGuid()
        Gravar_Log(Modulo_Log.Documentos, Tela, If(Inicio, Tipo_Log.Abrir, Tipo_Log.Abriu),
                   Descricao_Log:=If(Inicio, "Início", "Fim") & " [Via " & Via.ToString() & "]",
                   Ordem_Funcionario:=Ordem_Funcionario)
        Return Via
    End Function

End Module
