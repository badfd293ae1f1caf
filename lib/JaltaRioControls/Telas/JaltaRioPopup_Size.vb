''' <summary>The size a message popup is shown in.</summary>
Public Enum JaltaRioPopup_Size
    TamanhoMedio
End Enum
