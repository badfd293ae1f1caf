''' <summary>Look of a field's background and border (JaltaRioTextBox.Estilo_Fundo_Borda).</summary>
Public Enum JaltaRioEstilo_Fundo_Borda
    Padrao
    Sem_Fundo_E_Borda_Em_Baixo
End Enum
