Imports System.Threading.Tasks
Imports Log_Enum = S9_Classe_Dados.Util.Log.[Enum]

''' <summary>
''' The classification of a sale for the economic group of its company (on when the receipt's setting
''' GRUPO_ECONOMICO_VALIDACAO is): the user says whether the sale gave the group profit or loss, and the answer is
''' written in the log of the sale.
''' </summary>
Public Class Funcao_Grupo_Economico

    Public Enum Enum_Tipo_Grupo_Economico
        Geral_Empresarial_Classificacao
    End Enum

    Public Shared ReadOnly Property Funcao_Ativa_Validacao As Boolean
        Get
            Return Funcao_Geral.Configuracoes.GRUPO_ECONOMICO_VALIDACAO
        End Get
    End Property

    ''' <summary>Asks the classification (Obrigatorio: one must be given; otherwise Cancelar leaves the sale unclassified).</summary>
    Public Shared Function Exibir_Tela_Dialog_Classificar_Lucro_Prejuizo_Saida(Tipo As Enum_Tipo_Grupo_Economico, Controlador_Movimento As Classe_Movimento,
                                                                             Obrigatorio As Boolean) As Task
        Dim Botoes As New List(Of String) From {"Lucro", "Prejuízo"}
        If Not Obrigatorio Then Botoes.Add("Cancelar")
        Dim Resposta = S9_Funcoes.Dialogo_Modal.Mostrar("Grupo econômico", Controlador_Movimento.Texto_Log("Classifique para o grupo econômico", True, True) & ":",
                                                        Nothing, Botoes.ToArray(), Nothing, False, Botoes(0))
        If Resposta = "Cancelar" Then Return Task.CompletedTask
        Return S9_Classe_Dados.Util.Log.Log.EscreverAsync(Log_Enum.Modulo.Movimento, Log_Enum.Telas.Recebimento_Avulso_Envio_Notas, Log_Enum.Acao_INTERMEDIARIO.Alterou_Registro,
                                                          Controlador_Movimento.Texto_Log("Grupo econômico (" & Tipo.ToString() & "): " & Resposta, True, True))
    End Function

End Class
