Namespace Global.S9_Icones

    ''' <summary>
    ''' Glifos dos ícones usados como texto (TextBlock.Text / Icone) nas telas, tirados dos símbolos Unicode
    ''' que as fontes do sistema trazem.
    ''' </summary>
    Public Class Icones

        Public Const s9_avatar As String = "👤"
        Public Const s9_atualizar As String = "⟳"
        Public Const s9_mensagens_nova As String = "✉"
        Public Const s9_busca As String = "⌕"
        Public Const s9_menu As String = "☰"
        Public Const s9_layout_vertical_direito_off As String = "◨"
        Public Const s9_layout_horizontal_inferior_off As String = "⬓"
        Public Const s9_dropdown As String = "▾"

    End Class

End Namespace
