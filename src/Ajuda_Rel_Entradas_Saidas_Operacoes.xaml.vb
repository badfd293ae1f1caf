' Help popup whose constructor builds its designer content, then sets the help text to mention
' entries when the movement type is ENTRADA and exits otherwise.
Imports JaltaRioControls
Imports S9_Ambiente

Public Class Ajuda_Rel_Entradas_Saidas_Operacoes : Inherits JaltaRioPopup

	Sub New(Tipo_Movimento As S9_Ambiente.Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento)

		' Esta chamada é exigida pelo designer.
		InitializeComponent()

		If Tipo_Movimento = Enumerador.Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.ENTRADA Then
			Texto_Ajuda.Text = "Imprimir somente as entradas com as operações adicionadas nesta aba."
		Else
			Texto_Ajuda.Text = "Imprimir somente as saídas com as operações adicionadas nesta aba."
		End If

	End Sub
End Class
