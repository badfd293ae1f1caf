Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' STAND-IN for the SAT device (CF-e-SAT equipment) and its maker's communication library, which are hardware outside
''' this program. It stands for a computer with no SAT attached: the branch's SAT settings are read from the database,
''' but every command sent to the device fails, so no CF-e is ever issued, cancelled or signed by it.
''' </summary>
Public Class Dispositivo_SAT

    Private Const SEM_SAT As String = "O equipamento SAT não foi encontrado neste computador."

    Private _Controlador_Parametros_SAT As Configuracao_SAT
    Private _Lido As Boolean

    ''' <summary>The SAT settings of the current branch, or Nothing when none was configured.</summary>
    Public ReadOnly Property Controlador_Parametros_SAT As Configuracao_SAT
        Get
            If Not _Lido Then
                _Lido = True
                Dim Filial = Ambiente.Filial_Atual.Instancia
                Dim Ordem_Filial As Integer = If(Filial Is Nothing, 0, CInt(Filial.Ordem))
                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Controlador_Parametros_SAT = Contexto.Set(Of Configuracao_SAT)().FirstOrDefault(Function(C) C.Ordem_Filial = Ordem_Filial)
                End Using
            End If
            Return _Controlador_Parametros_SAT
        End Get
    End Property

    ''' <summary>Associates the signature of the software house (CNPJ of the developer and of the taxpayer) with the device.</summary>
    Public Function Associar_Assinatura(CNPJ_Software_House As String, Assinatura As String) As SAT_Retorno_Associar_Assinatura
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Sends the CF-e of a sale (XML) with the activation code; returns the device's answer.</summary>
    Public Function Enviar_Dados_Venda(Codigo_Ativacao As String, XML_CFe As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Cancels the last CF-e (its access key) with the activation code and the cancellation XML; returns the device's answer.</summary>
    Public Function Cancelar_Ultima_Venda(Codigo_Ativacao As String, Chave As String, XML_Cancelamento As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Asks the device its operational status (serial number, maker ...); returns the device's answer.</summary>
    Public Function Consultar_Status_Operacional(Codigo_Ativacao As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Changes the activation code (Opcao 1) or the emergency code (Opcao 2).</summary>
    Public Function Trocar_Codigo_De_Ativacao(Codigo_Atual As String, Opcao As Integer, Novo_Codigo As String, Confirmacao As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Asks the device for its log (the answer carries it in Base64).</summary>
    Public Function Extrair_Logs(Codigo_Ativacao As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Sends a test CF-e (XML) through the device to the tax authority and back; returns the device's answer.</summary>
    Public Function Teste_Fim_A_Fim(Codigo_Ativacao As String, XML_CFe As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Asks the device to update its basic software from the tax authority; returns the device's answer.</summary>
    Public Function Atualizar_Software_SAT(Codigo_Ativacao As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Blocks the device (BloquearSAT) with the activation code; returns the device's answer.</summary>
    Public Function Bloquear_SAT(Codigo_Ativacao As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Unblocks the device (DesbloquearSAT) with the activation code; returns the device's answer.</summary>
    Public Function Desbloquear_SAT(Codigo_Ativacao As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Asks whether the device is in operation (ConsultarSAT); returns the device's answer.</summary>
    Public Function Consultar_SAT() As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

    ''' <summary>Sends the network settings (XML) to the device; returns the device's answer.</summary>
    Public Function Configurar_Interface_De_Rede(Codigo_Ativacao As String, XML_Configuracao As String) As String
        Throw New InvalidOperationException(SEM_SAT)
    End Function

End Class
