Imports System.Threading.Tasks
Imports System.Xml.Linq
Imports S9_Ambiente

''' <summary>
''' The end-to-end test of the SAT device of the branch: a test CF-e of the branch is sent through the device to
''' the tax authority and back (answer "session|code|message|SEFAZ code|SEFAZ message|CF-e|time|number|access key",
''' code 09000 when the test passed); the codes, messages, access key and date of the answer are shown.
''' </summary>
Public Class Classe_SAT_Teste_Fim_a_Fim
    Inherits Classe_SAT_Resposta

    Private _Chave_Consulta As String = ""
    Private _Data As String = ""

    ''' <summary>The access key of the test CF-e.</summary>
    Public Property Chave_Consulta As String
        Get
            Return _Chave_Consulta
        End Get
        Set(value As String)
            SetProperty(_Chave_Consulta, value)
        End Set
    End Property

    ''' <summary>The moment of the answer (the device's yyyyMMddHHmmss), as dd/MM/yyyy HH:mm:ss.</summary>
    Public Property Data As String
        Get
            Return _Data
        End Get
        Set(value As String)
            SetProperty(_Data, value)
        End Set
    End Property

    ''' <summary>Reads the device's answer to the test.</summary>
    Public Sub Ler_Resposta(Resposta As String)
        Dim Parte = Ler_Codigos(Resposta)
        Dim Momento As Date
        Data = If(Date.TryParseExact(Parte(6), "yyyyMMddHHmmss", Nothing, Globalization.DateTimeStyles.None, Momento), Momento.ToString("dd/MM/yyyy HH:mm:ss"), Parte(6))
        Chave_Consulta = Parte(8)
    End Sub

    ''' <summary>The test CF-e of the branch: one item of one real paid in cash.</summary>
    Public Shared Function XML_Teste(CNPJ_Software_House As String, CNPJ_Emitente As String, IE_Emitente As String) As String
        Dim So_Digitos = Function(Texto As String) New String(If(Texto, "").Where(Function(C) Char.IsDigit(C)).ToArray())
        Dim CFe = <CFe>
                      <infCFe versaoDadosEnt="0.07">
                          <ide>
                              <CNPJ><%= So_Digitos(CNPJ_Software_House) %></CNPJ>
                              <signAC/>
                              <numeroCaixa>001</numeroCaixa>
                          </ide>
                          <emit>
                              <CNPJ><%= So_Digitos(CNPJ_Emitente) %></CNPJ>
                              <IE><%= So_Digitos(IE_Emitente) %></IE>
                              <indRatISSQN>N</indRatISSQN>
                          </emit>
                          <dest/>
                          <det nItem="1">
                              <prod>
                                  <cProd>1</cProd>
                                  <xProd>TESTE</xProd>
                                  <CFOP>5102</CFOP>
                                  <uCom>UN</uCom>
                                  <qCom>1.0000</qCom>
                                  <vUnCom>1.00</vUnCom>
                                  <indRegra>A</indRegra>
                              </prod>
                              <imposto>
                                  <ICMS><ICMSSN102><Orig>0</Orig><CSOSN>102</CSOSN></ICMSSN102></ICMS>
                                  <PIS><PISSN><CST>49</CST></PISSN></PIS>
                                  <COFINS><COFINSSN><CST>49</CST></COFINSSN></COFINS>
                              </imposto>
                          </det>
                          <total/>
                          <pgto><MP><cMP>01</cMP><vMP>1.00</vMP></MP></pgto>
                      </infCFe>
                  </CFe>
        Return CFe.ToString(SaveOptions.DisableFormatting)
    End Function

    ''' <summary>Sends the test CF-e of the current branch through its device and reads the answer.</summary>
    Public Function Efetuar_Teste() As Task
        Return Task.Run(Sub()
                            Dim Dispositivo As New Dispositivo_SAT
                            If Dispositivo.Controlador_Parametros_SAT Is Nothing Then Throw New InvalidOperationException("O SAT não foi configurado nesta filial.")
                            Dim Filial = Ambiente.Filial_Atual.Instancia
                            Dim XML = XML_Teste(Ambiente.SAT.CNPJ_Desenvolvedor, If(Filial Is Nothing, "", CStr(Filial.CNPJ)), If(Filial Is Nothing, "", CStr(Filial.IE)))
                            Ler_Resposta(Dispositivo.Teste_Fim_A_Fim(Dispositivo.Controlador_Parametros_SAT.Codigo_Ativacao, XML))
                        End Sub)
    End Function

End Class
