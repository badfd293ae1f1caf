Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The change of the activation code (or, with Tipo_Codigo_Ativacao False, of the emergency code) of the SAT device:
''' the codes typed are checked and the change is sent to the device (Dispositivo_SAT).
''' </summary>
Public Class Classe_SAT_Trocar_Codigo_Ativacao

    ''' <summary>True to change the activation code, False for the emergency code.</summary>
    Public Property Tipo_Codigo_Ativacao As Boolean = True
    Public Property Codigo_Ativacao As String = ""
    Public Property Novo_Codigo_Ativacao As String = ""
    Public Property Confirma_Codigo_Ativacao As String = ""

    ''' <summary>
    ''' The three codes are required (Campo_Obrigatorio_Branco "Codigo", "Novo Codigo", "Confirma Codigo"); the new code
    ''' has 8 to 32 characters and the confirmation repeats it.
    ''' </summary>
    Public Sub Validar()
        If String.IsNullOrEmpty(Codigo_Ativacao) Then Throw New Campo_Obrigatorio_Branco("Codigo", "Informe o código atual.")
        If String.IsNullOrEmpty(Novo_Codigo_Ativacao) Then Throw New Campo_Obrigatorio_Branco("Novo Codigo", "Informe o novo código.")
        If String.IsNullOrEmpty(Confirma_Codigo_Ativacao) Then Throw New Campo_Obrigatorio_Branco("Confirma Codigo", "Confirme o novo código.")
        If Novo_Codigo_Ativacao.Length < 8 OrElse Novo_Codigo_Ativacao.Length > 32 Then Throw New Campo_Incorreto("Novo Codigo", "O novo código deve ter de 8 a 32 caracteres.")
        If Novo_Codigo_Ativacao <> Confirma_Codigo_Ativacao Then Throw New Campo_Incorreto("Confirma Codigo", "A confirmação não confere com o novo código.")
        If Novo_Codigo_Ativacao = Codigo_Ativacao Then Throw New Campo_Incorreto("Novo Codigo", "O novo código deve ser diferente do atual.")
    End Sub

    ''' <summary>Checks the codes and changes them in the device; a refusal of the device is thrown with its message.</summary>
    Public Sub Alterar_Codigo_Ativacao()
        Validar()
        Dim Resposta = SAT_Retorno_Associar_Assinatura.Ler(New Dispositivo_SAT().Trocar_Codigo_De_Ativacao(Codigo_Ativacao, If(Tipo_Codigo_Ativacao, 1, 2), Novo_Codigo_Ativacao, Confirma_Codigo_Ativacao))
        ' 18000: code changed.
        If Resposta.Codigo <> "18000" Then Throw New InvalidOperationException("O SAT não alterou o código: " & Resposta.Codigo & " - " & Resposta.Mensagem)
    End Sub

End Class
