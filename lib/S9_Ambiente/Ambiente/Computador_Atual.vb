Imports System.Net.NetworkInformation

Partial Public Module Ambiente

    ''' <summary>
    ''' This computer: its name and network address (used to tell active sessions apart) and the
    ''' printers configured for it.
    ''' </summary>
    Public Class Computador_Atual

        Public Shared Property Nome As String = Environment.MachineName

        Public Shared Property Impressora_Padrao_Ticket As String = ""
        Public Shared Property Impressora_Padrao_Carnes As String = ""

        Private Shared _MAC_Address As String

        ''' <summary>
        ''' Physical address of the first network interface that is up (not loopback), as
        ''' twelve hex digits; empty when there is none.
        ''' </summary>
        Public Shared ReadOnly Property MAC_Address As String
            Get
                If _MAC_Address Is Nothing Then
                    _MAC_Address = ""
                    For Each Placa As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                        If Placa.OperationalStatus = OperationalStatus.Up AndAlso Placa.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                            Dim Endereco As String = Placa.GetPhysicalAddress().ToString()
                            If Endereco <> "" Then
                                _MAC_Address = Endereco
                                Exit For
                            End If
                        End If
                    Next
                End If
                Return _MAC_Address
            End Get
        End Property

    End Class

End Module
