Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Public Class Tela_Movimento_Saida_Fiscal
    Inherits Tela_Movimento_Saida

    ''' <summary>
    ''' Its exceptions reach the discount or surcharge panel that raised the change, which shows
    ''' them and stays open.
    ''' </summary>
    Protected Overrides Sub Depois_Calcula_Acrescimo_Desconto()
        If Controlador_Movimento.Emite_Cupom_Fiscal Then
            If Not Impressora_Fiscal.Instancia.Verifica_Comunicacao(False) Then
                Throw New Exception("Alteração não permitida. ECF sem comunicação.")
            End If
            ' The receipt is totalled with the summed discount before the line is saved.
            Controlador_Movimento.Totaliza_Cupom_Fiscal(Controlador_Movimento.Linha.Desconto_Valor_Somado)
            CType(Controlador_Movimento, Classe_Movimento_Saida_Tela_Saida).Gravar_Linha()
        End If
        ' Runs only after the save finishes, and is skipped if the ECF check throws.
        MyBase.Depois_Calcula_Acrescimo_Desconto()
    End Sub
End Class
