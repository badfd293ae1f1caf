Imports System.IO
Imports System.Xml.Serialization
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.SAT
Imports S9_Excecao.Excecoes.Validacao
Imports JaltaRio_Funcoes

''' <summary>
''' The network settings of the SAT device (the "config" XML of the SAT specification): kind of interface
''' (ETHE/WIFI), fixed address or DHCP, Wi-Fi network and security, proxy. Enviar_Dados checks them, writes them
''' to Configuracao_Rede_SAT.xml beside the program and sends them to the device (code 12000 when it took them);
''' Carregar_Dados reads that file back.
''' </summary>
Public Class Classe_Sat_Interface_Rede
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Rede_Configurada As String = "12000"
    Public Const Nome_Arquivo As String = "Configuracao_Rede_SAT.xml"

    ''' <summary>The settings as the device reads them.</summary>
    <XmlRoot("config")>
    Public Class Configuracao_Rede
        Public Property tipoInter As String = Ler_Codigo(Tipo_Rede_Sat.Ethernet)
        Public Property SSID As String = ""
        Public Property seg As String = Ler_Codigo(Tipo_Seguranca_Rede_Sem_Fio_Sat.Nenhuma)
        Public Property codigo As String = ""
        Public Property tipoLan As String = Ler_Codigo(Tipo_Lan_Sat.DHCP)
        Public Property lanIP As String = ""
        Public Property lanMask As String = ""
        Public Property lanGW As String = ""
        Public Property lanDNS1 As String = ""
        Public Property lanDNS2 As String = ""
        Public Property usuario As String = ""
        Public Property senha As String = ""
        Public Property proxy As String = CStr(Ler_Codigo(Tipo_Proxy_Sat.Nao_Configurado))
        Public Property proxy_ip As String = ""
        Public Property proxy_porta As String = ""
        Public Property proxy_user As String = ""
        Public Property proxy_senha As String = ""
    End Class

    Private _config As New Configuracao_Rede

    Public Property config As Configuracao_Rede
        Get
            Return _config
        End Get
        Set(value As Configuracao_Rede)
            SetProperty(_config, value)
        End Set
    End Property

    ''' <summary>The last sending failed (the device refused the settings).</summary>
    Public Property Ocorreu_Erro As Boolean

    Public Shared ReadOnly Property Caminho_Arquivo As String
        Get
            Return Path.Combine(Ambiente.Sistema.StartUpPath, Nome_Arquivo)
        End Get
    End Property

    ''' <summary>The fields the kinds chosen ask for must be filled (the names are the screen's labels).</summary>
    Public Shared Sub Validar(C As Configuracao_Rede)
        Dim Exigir = Sub(Valor As String, Campo As String)
                         If String.IsNullOrWhiteSpace(Valor) Then Throw New Campo_Obrigatorio_Branco(Campo, "O campo '" & Campo & "' deve ser preenchido.")
                     End Sub
        Exigir(C.tipoLan, "Tipo de Rede Lan")
        If C.tipoLan = CStr(Ler_Codigo(Tipo_Lan_Sat.IP_Fixo)) Then
            Exigir(C.lanIP, "IP SAT")
            Exigir(C.lanMask, "Máscara de Sub-Rede")
            Exigir(C.lanGW, "Gateway")
            Exigir(C.lanDNS1, "DNS 1")
            Exigir(C.lanDNS2, "DNS 2")
        End If
        If C.tipoInter = CStr(Ler_Codigo(Tipo_Rede_Sat.Wifi)) Then
            Exigir(C.SSID, "Nome da Rede")
            Exigir(C.seg, "Tipo de Senha")
            If C.seg <> CStr(Ler_Codigo(Tipo_Seguranca_Rede_Sem_Fio_Sat.Nenhuma)) Then Exigir(C.senha, "Senha Wi-Fi")
        End If
        If C.proxy <> CStr(Ler_Codigo(Tipo_Proxy_Sat.Nao_Configurado)) Then
            Exigir(C.proxy_ip, "Proxy IP Servidor")
            Exigir(C.proxy_porta, "Proxy Porta")
            If C.proxy = CStr(Ler_Codigo(Tipo_Proxy_Sat.Proxy_Configuracao)) Then
                Exigir(C.proxy_user, "Usuário Proxy")
                Exigir(C.proxy_senha, "Senha Proxy")
            End If
        End If
    End Sub

    ''' <summary>The settings as the XML the device takes.</summary>
    Public Shared Function Gerar_XML(C As Configuracao_Rede) As String
        Dim Serializador As New XmlSerializer(GetType(Configuracao_Rede))
        Dim Sem_Namespaces As New XmlSerializerNamespaces({New Xml.XmlQualifiedName("", "")})
        Using Escritor As New StringWriter
            Serializador.Serialize(Escritor, C, Sem_Namespaces)
            Return Escritor.ToString()
        End Using
    End Function

    ''' <summary>Reads the settings last written (none when there is no file).</summary>
    Public Sub Carregar_Dados()
        If Not File.Exists(Caminho_Arquivo) Then Throw New FileNotFoundException("Nenhuma configuração de rede foi gravada em " & Caminho_Arquivo & ".")
        Using Leitor As New StreamReader(Caminho_Arquivo)
            config = DirectCast(New XmlSerializer(GetType(Configuracao_Rede)).Deserialize(Leitor), Configuracao_Rede)
        End Using
    End Sub

    ''' <summary>Checks the settings, writes them to the file and sends them to the device of the branch.</summary>
    Public Sub Enviar_Dados()
        Ocorreu_Erro = True
        Validar(config)
        Dim XML = Gerar_XML(config)
        File.WriteAllText(Caminho_Arquivo, XML)
        Dim Dispositivo As New Dispositivo_SAT
        If Dispositivo.Controlador_Parametros_SAT Is Nothing Then Throw New InvalidOperationException("O SAT não foi configurado nesta filial.")
        Dim Resposta = SAT_Retorno_Associar_Assinatura.Ler(Dispositivo.Configurar_Interface_De_Rede(Dispositivo.Controlador_Parametros_SAT.Codigo_Ativacao, XML))
        If Resposta.Codigo <> Rede_Configurada Then Throw New InvalidOperationException("O SAT não aceitou a configuração: " & Resposta.Codigo & " - " & Resposta.Mensagem)
        Ocorreu_Erro = False
    End Sub

    ''' <summary>Back to the settings of a new device (Ethernet, DHCP, no proxy).</summary>
    Public Sub Limpa_Propriedades()
        config = New Configuracao_Rede
    End Sub

End Class
