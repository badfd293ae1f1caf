Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The movement of a cash register (J070). Fechar_Dia closes the day of a register: everything it holds (money,
''' vouchers, card slips and cheques still open) moves to the register its day's closing goes to
''' (Caixas.Ordem_Caixa_Fechamento), written as a transfer between the registers.
''' </summary>
Public Class Classe_Movimento_Caixa_v2
    Inherits BindableBase

    ''' <summary>
    ''' Closes the day of the register Ordem_Caixa of the branch Ordem_Filial. Raises Campo_Incorreto when the
    ''' register is not found or is of another branch, and when it has no closing register (or is its own).
    ''' </summary>
    Public Sub Fechar_Dia(Ordem_Filial As Integer, Ordem_Caixa As Integer)
        Dim Fechamento As New Classe_Sangria_Caixa_v2(Ordem_Caixa)
        Dim Caixa = Fechamento.Controlador_Caixa.Linha
        If Caixa Is Nothing OrElse Caixa.Ordem <> Ordem_Caixa Then Throw New Campo_Incorreto("Caixa", "Caixa não encontrado.")
        If Caixa.Ordem_Filial <> 0 AndAlso Caixa.Ordem_Filial <> Ordem_Filial Then Throw New Campo_Incorreto("Caixa", "O caixa " & Caixa.Codigo & " é de outra filial.")
        Dim Destino = Caixa.Ordem_Caixa_Fechamento
        If Destino = 0 OrElse Destino = Ordem_Caixa Then
            Throw New Campo_Incorreto("Caixa de Fechamento", "O caixa " & Caixa.Codigo & " não tem caixa de fechamento configurado.")
        End If
        Fechamento.Valor_Retirar = Fechamento.Valor_Disponivel
        Fechamento.Retirar_Cartoes = True
        Fechamento.Retirar_Cheques = True
        Fechamento.Retirar_Vales = True
        Fechamento.Transferir(Destino, If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
    End Sub

End Class
