Imports S9_Funcoes

Partial Public Class Tela_Configura_Preco

    Private _Parcelas_Iguais As UC_Configura_Preco_Plano_Pagamento_Parc_Iguais

    ''' <summary>
    ''' The equal installments entry (UC_Configura_Preco_Plano_Pagamento_Parc_Iguais) over this screen, opened when the
    ''' payment plan page's "Parcelas Iguais" is checked.
    ''' </summary>
    Public Sub Abrir_Parcelas_Iguais()
        _Parcelas_Iguais = New UC_Configura_Preco_Plano_Pagamento_Parc_Iguais(Me)
        Modulo_Animacoes.Exibir_Tela(_Parcelas_Iguais, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Closes the equal installments entry: the plan it wrote stays in the page's list, to be saved with the table,
    ''' and "Parcelas Iguais" is unchecked.
    ''' </summary>
    Public Sub Fechar_Tela_Configurar_Preço()
        If _Parcelas_Iguais Is Nothing Then Exit Sub
        Dim Tela = _Parcelas_Iguais
        _Parcelas_Iguais = Nothing
        Modulo_Animacoes.Ocultar_Tela(Tela, 300, 0, True, Sub()
                                                              _UC_Configura_Preco_Plano_Pagamento.Check_Parc_Iguais.IsChecked = False
                                                              _UC_Configura_Preco_Plano_Pagamento.Parcela.Focus()
                                                          End Sub, False, Nothing)
    End Sub

End Class
