''' <summary>
''' Layout of the printed letter of correction of an NF-e: the company, branch, printing date and
''' time in the header, then for each letter its note, customer, protocol, correction and
''' conditions of use.
''' </summary>
Public Class Relatorio_Carta_Correcao
    Inherits Modelo_Relatorio

    Public ReadOnly Property empresa1 As New Campo_Relatorio
    Public ReadOnly Property filial1 As New Campo_Relatorio("Filial")
    Public ReadOnly Property Data As New Campo_Relatorio("Data", "dd/MM/yyyy")
    Public ReadOnly Property Hora As New Campo_Relatorio("Hora", "HH:mm")

    Public ReadOnly Property Numero_Nota As New Campo_Relatorio("Nota", "", "Numero_Nota")
    Public ReadOnly Property Chave_Acesso As New Campo_Relatorio("Chave de Acesso", "", "Chave_Acesso")
    Public ReadOnly Property Data_Movimento As New Campo_Relatorio("Data da Nota", "", "Data")
    Public ReadOnly Property Sequencia As New Campo_Relatorio("Sequência", "", "Sequencia")
    Public ReadOnly Property Cli_For As New Campo_Relatorio("Cliente/Fornecedor", "", "Nome_Cli_For")
    Public ReadOnly Property Codigo_Cli_For As New Campo_Relatorio("Código", "", "Codigo_Cli_For")
    Public ReadOnly Property Ambiente As New Campo_Relatorio("Ambiente", "", "Ambiente")
    Public ReadOnly Property Estado_Receptor As New Campo_Relatorio("Órgão Receptor", "", "Estado_Receptor")
    Public ReadOnly Property Numero_Protocolo As New Campo_Relatorio("Protocolo", "", "Numero_Protocolo")
    Public ReadOnly Property Data_Hora_Protocolo As New Campo_Relatorio("Data/Hora do Protocolo", "", "Data_Hora_Protocolo")
    Public ReadOnly Property Situacao As New Campo_Relatorio("Situação", "", "Situacao_Carta_Correcao")
    Public ReadOnly Property Correcao As New Campo_Relatorio("Correção", "", "Correcao")
    Public ReadOnly Property Condicoes As New Campo_Relatorio("Condições de Uso", "", "Condicoes")

    Public Sub New()
        MyBase.New("Carta de Correção")
        Quebrar_Pagina = True
    End Sub

End Class
