Imports S9_Classe_Dados

''' <summary>
''' The consumer note of a sale as the integrated checkout keeps it: the consumer it names (the sale's NFCE_Cupom_*
''' fields, taken from the sale's customer when the sale names none) and its ticket (Ver_Ticket), the text shown and
''' printed for the consumer.
''' </summary>
Public Class Classe_Movimento_Nota_Fiscal

    Private ReadOnly _Controlador_Movimento As Classe_Movimento
    Private ReadOnly _Ver_Ticket As New Classe_Movimento_Ticket

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    Public ReadOnly Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    ''' <summary>The ticket of the note.</summary>
    Public ReadOnly Property Ver_Ticket As Classe_Movimento_Ticket
        Get
            Return _Ver_Ticket
        End Get
    End Property

    ''' <summary>The sale names the customer as its consumer (name, CPF or CNPJ, address) when it names none yet.</summary>
    Public Sub Identificar_Consumidor(Cli_For As Cli_For)
        Dim Linha = _Controlador_Movimento.Linha
        If Linha Is Nothing OrElse Cli_For Is Nothing OrElse Cli_For.Ordem = 0 OrElse Not String.IsNullOrWhiteSpace(Linha.NFCE_Cupom_Documento_Cliente) Then Exit Sub
        Linha.NFCE_Cupom_Nome_Cliente = Cli_For.Nome
        Linha.NFCE_Cupom_Documento_Cliente = If(String.IsNullOrWhiteSpace(Cli_For.CPF), Cli_For.CNPJ, Cli_For.CPF)
        Linha.NFCE_Cupom_Endereco_Cliente = Cli_For.Endereco
        Linha.NFCE_Cupom_Numero_Cliente = Cli_For.Numero
        Linha.NFCE_Cupom_Bairro_Cliente = Cli_For.Bairro
        Linha.NFCE_Cupom_Cidade_Cliente = Cli_For.Cidade
        Linha.NFCE_Cupom_CEP_Cliente = Cli_For.CEP
    End Sub

End Class
