''' <summary>
''' Options live in XAML; defaults: this branch only, service's stored price.
''' </summary>
Public Class UC_Entradas_Configuracoes_Importacao_Servicos
End Class
