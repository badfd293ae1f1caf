Imports S9_Ambiente.Enumerador

''' <summary>The reading of the fiscal memory (LMF) of the fiscal printer, by dates or by reductions (Z).</summary>
Public Class Classe_Fiscal_LMF
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Property Tipo As Fiscal_Tipo_Imprime_MF
    Public Property Por_Data As Boolean = True
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    Public Property Reducao_Inicial As Integer
    Public Property Reducao_Final As Integer

    ''' <summary>
    ''' A range by dates needs both dates, the first not after the last; a range by numbers needs both numbers above
    ''' zero, the first not above the last (Campo_Obrigatorio_Branco / Campo_Incorreto "Inicial" or "Final").
    ''' </summary>
    Public Shared Sub Validar_Intervalo(Por_Data As Boolean, Data_Inicial As Date?, Data_Final As Date?, Inicial As Integer, Final As Integer)
        If Por_Data Then
            If Not Data_Inicial.HasValue Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Inicial", "Informe a data inicial.")
            If Not Data_Final.HasValue Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Final", "Informe a data final.")
            If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Final", "A data final deve ser igual ou posterior à inicial.")
        Else
            If Inicial <= 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Inicial", "Informe o número inicial.")
            If Final <= 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Final", "Informe o número final.")
            If Final < Inicial Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Final", "O número final deve ser igual ou maior que o inicial.")
        End If
    End Sub

    ''' <summary>Checks the range and prints the reading in the fiscal printer.</summary>
    Public Sub Gerar()
        Validar_Intervalo(Por_Data, Data_Inicial, Data_Final, Reducao_Inicial, Reducao_Final)
        If Por_Data Then
            Impressora_Fiscal.Instancia.Leitura_Memoria_Fiscal(Tipo, Data_Inicial, Data_Final, 0, 0)
        Else
            Impressora_Fiscal.Instancia.Leitura_Memoria_Fiscal(Tipo, Nothing, Nothing, Reducao_Inicial, Reducao_Final)
        End If
    End Sub

End Class
