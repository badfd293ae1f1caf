Imports S9_Classe_Dados

''' <summary>
''' The e-mail of a note as soon as the SEFAZ authorised it: on when the branch's setting given is (the NF-e's or the
''' NFC-e's e-mail after authorisation, Ambiente.NFe / Ambiente.NFCe) and an e-mail server is configured.
''' </summary>
Public Class Funcao_Envio_Automatico_Apos_Autorizar

    Public Shared Function Funcao_Ativa(Configuracao_Filial As Boolean) As Boolean
        If Not Configuracao_Filial Then Return False
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of Configuracoes_Email)().Any()
        End Using
    End Function

    ''' <summary>The question asked once the note was e-mailed: whether its DANFE is printed as well.</summary>
    Public Shared Function Recuperar_Tipo_Envio() As String
        Return "A nota foi enviada por e-mail. Deseja imprimir o DANFE?"
    End Function

End Class
