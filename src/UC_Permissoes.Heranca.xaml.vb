' Declares a generic UC_Permissoes over group and employee detail types, extending the non-generic
' UC_Permissoes.
Imports System.ComponentModel
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Excecao
Public Class UC_Permissoes(Of Tipo_Detalhe_Grupo As {Class, New, ITipoDetalhe_Grupo, INotifyPropertyChanged}, Tipo_Detalhe_Funcionario As {Class, New, ITipoDetalhe_Funcionario, INotifyPropertyChanged})
    Inherits UC_Permissoes
End Class
