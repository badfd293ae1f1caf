''' <summary>
''' State of a JaltaRioPopup. A popup is either shown (Aberto) or not (Fechado: never shown yet, or closed by the
''' user or by the code). The screens ask "is the last popup still up?" under many names; each of those names
''' is the same state as Fechado or Aberto.
''' </summary>
Public Enum JaltaRioPopup_Situacao
    Fechado = 0
    Aberto = 1

    ' The shown state under its other names.
    Mostrando = Aberto

    ' The closed (not shown) state under its other names.
    Fechada = Fechado
    Fechando = Fechado
    Fechando_Pelo_Usuario = Fechado
    Fechando_Fechado = Fechado
    Fechada_Pelo_Programador = Fechado
    Fechada_Com_Erro = Fechado
    Fechada_Nao_Mostrar = Fechado
    FechadoPorInteracao = Fechado
    Fechado_Usuario = Fechado
    Fechado_com_animacao = Fechado
    Fechamento_Inesperado = Fechado
    Fechar_ = Fechado
    Foi_Fechada = Fechado
    Foi_Fechado = Fechado
    IsFechado = Fechado
    popFechado = Fechado
    Popup_Fechado = Fechado
    Window_fechada = Fechado
    Closed = Fechado
    Oculto = Fechado
    Oculta = Fechado
    Ocultada = Fechado
    Ocultando = Fechado
    Ocultar = Fechado
    Escondido = Fechado
    Invisivel = Fechado
    Nao_Visivel = Fechado
    Nao_Exibido = Fechado
    Minimizado = Fechado
    Desativado = Fechado
    Inativo = Fechado
    Descarregada = Fechado
    Apresentando_Sumindo = Fechado
    Resultado = Fechado
    Indefinido = Fechado
    Indefinida = Fechado
    Nada = Fechado
    Nenhum = Fechado
End Enum
