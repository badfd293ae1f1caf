''' <summary>
''' The operational status of the SAT device of the branch, asked of the device (its answer
''' "session|code|message|SEFAZ code|SEFAZ message|serial|LAN kind|IP|MAC|mask|gateway|DNS 1|DNS 2|network status|
''' battery|memory total|memory used|date and time|basic software version|layout version|last CF-e|first CF-e kept|
''' last CF-e kept|last transmission|last communication|certificate issue|certificate expiry|operation state",
''' code 10000 when answered).
''' </summary>
Public Class Classe_Sat_Consulta_Status_Operacao
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Status_Consultado As String = "10000"

    ''' <summary>The fields of the device's answer.</summary>
    Public Class Status_Operacao
        Public Property Codigo_Mensagem_Retorno As String = ""
        Public Property Mensagem_Retorno As String = ""
        Public Property Codigo_Mensagem_SEFAZ As String = ""
        Public Property Mensagem_SEFAZ As String = ""
        Public Property Numero_Serie As String = ""
        Public Property Info_IP As String = ""
        Public Property Info_MAC_Address As String = ""
        Public Property Info_Mascara_Sub_Rede As String = ""
        Public Property Info_Gateway As String = ""
        Public Property Info_DNS12 As String = ""
        Public Property Info_Status_Rede As String = ""
        Public Property Info_Nivel_Bateria As String = ""
        Public Property Info_Memoria_Total_Dispo As String = ""
        Public Property Info_Data_Hora As String = ""
        Public Property Info_Versao_Sftw_Basico As String = ""
        Public Property Info_Versao_Leiaute As String = ""
        Public Property Info_Ultimo_CFSAT As String = ""
        Public Property Info_Primeiro_CFSAT As String = ""
        Public Property Info_Primeiro_CFSAT_Armazenado As String = ""
        Public Property Info_Data_Hora_Ult_Trans_Para_Sefaz As String = ""
        Public Property Info_Data_Hora_Ult_Com_Sefaz As String = ""
        Public Property Info_Data_Emissao_Certificado_Instaldo As String = ""
        Public Property Info_Data_Vencimento_Certificado_Instaldo As String = ""
        Public Property Info_Estado_operacao_SAT As String = ""
    End Class

    Private _Status As New Status_Operacao

    Public Property Status As Status_Operacao
        Get
            Return _Status
        End Get
        Set(value As Status_Operacao)
            SetProperty(_Status, value)
        End Set
    End Property

    ''' <summary>Reads the device's answer (the parts it has; the memory as used of total).</summary>
    Public Shared Function Ler_Resposta(Resposta As String) As Status_Operacao
        Dim P = If(Resposta, "").Split("|"c)
        Dim Parte = Function(i As Integer) If(P.Length > i, P(i), "")
        Return New Status_Operacao With {
            .Codigo_Mensagem_Retorno = Parte(1), .Mensagem_Retorno = Parte(2), .Codigo_Mensagem_SEFAZ = Parte(3), .Mensagem_SEFAZ = Parte(4),
            .Numero_Serie = Parte(5), .Info_IP = Parte(7), .Info_MAC_Address = Parte(8), .Info_Mascara_Sub_Rede = Parte(9), .Info_Gateway = Parte(10),
            .Info_DNS12 = If(Parte(12) = "", Parte(11), Parte(11) & " / " & Parte(12)), .Info_Status_Rede = Parte(13), .Info_Nivel_Bateria = Parte(14),
            .Info_Memoria_Total_Dispo = If(Parte(15) = "", "", Parte(16) & " / " & Parte(15)), .Info_Data_Hora = Parte(17),
            .Info_Versao_Sftw_Basico = Parte(18), .Info_Versao_Leiaute = Parte(19), .Info_Ultimo_CFSAT = Parte(20),
            .Info_Primeiro_CFSAT = Parte(21), .Info_Primeiro_CFSAT_Armazenado = Parte(22), .Info_Data_Hora_Ult_Trans_Para_Sefaz = Parte(23),
            .Info_Data_Hora_Ult_Com_Sefaz = Parte(24), .Info_Data_Emissao_Certificado_Instaldo = Parte(25),
            .Info_Data_Vencimento_Certificado_Instaldo = Parte(26), .Info_Estado_operacao_SAT = Parte(27)}
    End Function

    ''' <summary>Asks the device of the branch (its activation code) its operational status.</summary>
    Public Sub Consultar()
        Dim Dispositivo As New Dispositivo_SAT
        If Dispositivo.Controlador_Parametros_SAT Is Nothing Then Throw New InvalidOperationException("O SAT não foi configurado nesta filial.")
        Status = Ler_Resposta(Dispositivo.Consultar_Status_Operacional(Dispositivo.Controlador_Parametros_SAT.Codigo_Ativacao))
    End Sub

End Class
