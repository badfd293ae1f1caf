Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Controller of the shipments screen (Tela_Envio_Avulso): the ad-hoc shipments (Envio_Avulso), searched by shipping
''' date into an editable list (a shipment removed from it is deleted by Gravar_Lista_Sync) and written one at a time
''' (Nova_Linha, Acha1, Gravar_Linha), and the shipping data of the sales (Atualizar_Dados_Envio_Saida).
''' </summary>
Public Class Classe_Envio_Avulso
    Inherits S9Classe_Dados(Of Envio_Avulso)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>
    ''' Lists the shipments sent from Data_Inicio to Data_Fim (whole days; a date not given leaves that side open), by
    ''' shipping date.
    ''' </summary>
    Public Sub Buscar_Envios_Avulsos(Data_Inicio As Date?, Data_Fim As Date?)
        Dim De = If(Data_Inicio.HasValue, Data_Inicio.Value.Date, Date.MinValue)
        Dim Ate = If(Data_Fim.HasValue, Data_Fim.Value.Date.AddDays(1), Date.MaxValue)
        Contexto_Lista = Nothing
        Dim Envios = Contexto_Lista.Set(Of Envio_Avulso)().
            Where(Function(E) (Not Data_Inicio.HasValue OrElse E.Data_Envio >= De) AndAlso (Not Data_Fim.HasValue OrElse E.Data_Envio < Ate)).
            OrderBy(Function(E) E.Data_Envio).ThenBy(Function(E) E.Ordem).ToList()
        Inicia_Lista_Editavel()
        For Each Envio In Envios
            Lista.Add(Envio)
        Next
    End Sub

    ''' <summary>Writes the current shipment: its date, how it was sent and its shipping number are required.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing Then Validar_Envio(Linha.Data_Envio, "Data", Linha.Modo_Envio, Linha.Numero_Envio)
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>
    ''' Records the shipping data of the sale (its date, how it was sent and its shipping number, all required), adding
    ''' them when the sale has none yet.
    ''' </summary>
    Public Sub Atualizar_Dados_Envio_Saida(Movimento As Movimento_Envio_Avulso)
        If Movimento Is Nothing Then Throw New Campo_Obrigatorio_Branco("Saída", "Selecione a saída.")
        Validar_Envio(Movimento.Data_Envio, "Data de Envio", Movimento.Modo_Envio, Movimento.Numero_Envio)

        Dim Ordem_Movimento = Movimento.Ordem_Movimento
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Dados = Contexto.Set(Of Movimento_Dados_Envio)().FirstOrDefault(Function(E) E.Ordem_Movimento = Ordem_Movimento)
            If Dados Is Nothing Then
                Dados = New Movimento_Dados_Envio With {.Ordem_Movimento = Ordem_Movimento}
                Contexto.Set(Of Movimento_Dados_Envio)().Add(Dados)
            End If
            Dados.Data_Envio = Movimento.Data_Envio
            Dados.Modo_Envio = Movimento.Modo_Envio
            Dados.Numero_Envio = Movimento.Numero_Envio
            Salvar(Contexto, False)
        End Using
    End Sub

    Private Shared Sub Validar_Envio(Data_Envio As Date?, Nome_Data As String, Modo_Envio As String, Numero_Envio As String)
        If Not Data_Envio.HasValue Then Throw New Campo_Obrigatorio_Branco(Nome_Data)
        If String.IsNullOrWhiteSpace(Modo_Envio) Then Throw New Campo_Obrigatorio_Branco("Modo de Envio")
        If String.IsNullOrWhiteSpace(Numero_Envio) Then Throw New Campo_Obrigatorio_Branco("Número de Envio")
    End Sub

End Class
