Imports S9_Ambiente.Enumerador.Financeiro

Partial Public Class S9DbContext

    ''' <summary>
    ''' The fixed level 3 accounts the program takes by themselves (Plano_Contas3_Fixos: the credit entry's, the bank
    ''' charges', the employee vouchers' ...), made with the tables: each coded with its number, which the screens that
    ''' take one by its Ordem read as that too (Tarifas_Diversas, coded 0, comes last, as an Ordem of 0 is none), under a
    ''' fixed level 2 and level 1 account of revenue (R) or, for the bank charges and vouchers, expense (D).
    ''' </summary>
    Private Sub Criar_Plano_Contas_Fixos()
        Dim Niveis As New Dictionary(Of String, (Nivel1 As Plano_Contas1, Nivel2 As Plano_Contas2))
        For Each Tipo In {"R", "D"}
            Dim Nome = If(Tipo = "R", "Receitas", "Despesas")
            Dim Nivel1 = [Set](Of Plano_Contas1)().Add(New Plano_Contas1 With {.Codigo = If(Tipo = "R", "1", "2"), .Nome = Nome, .Rec_Desp = Tipo, .Fixo = True})
            SaveChanges()
            Niveis(Tipo) = (Nivel1, [Set](Of Plano_Contas2)().Add(New Plano_Contas2 With {.Codigo = Nivel1.Codigo, .Nome = Nome & " Fixas", .Ordem_Plano_Contas1 = Nivel1.Ordem, .Fixo = True}))
            SaveChanges()
        Next
        For Each Fixa In [Enum].GetValues(GetType(Plano_Contas3_Fixos)).Cast(Of Plano_Contas3_Fixos)().OrderBy(Function(F) If(F = Plano_Contas3_Fixos.Tarifas_Diversas, Integer.MaxValue, CInt(F)))
            Dim Tipo = If(Fixa = Plano_Contas3_Fixos.Tarifas_Diversas OrElse Fixa = Plano_Contas3_Fixos.Vale, "D", "R")
            [Set](Of Plano_Contas3)().Add(New Plano_Contas3 With {
                .Codigo = CInt(Fixa).ToString(), .Nome = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Fixa), .Fixo = True, .Rec_Desp = Tipo,
                .Ordem_Plano_Contas2 = Niveis(Tipo).Nivel2.Ordem, .Codigo_Plano_Contas2 = Niveis(Tipo).Nivel2.Codigo, .Nome_Plano_Contas2 = Niveis(Tipo).Nivel2.Nome,
                .Codigo_Plano_Contas1 = Niveis(Tipo).Nivel1.Codigo, .Nome_Plano_Contas1 = Niveis(Tipo).Nivel1.Nome})
            SaveChanges()
        Next
    End Sub

End Class
