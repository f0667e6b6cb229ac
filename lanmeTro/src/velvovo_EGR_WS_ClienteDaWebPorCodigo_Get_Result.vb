''' <summary>
''' Carries one result row as fifteen public auto-implemented String properties with no methods,
''' defaults or checks; every field stays Nothing until set, so any of them can be Nothing when
''' read.
''' </summary>
Public Class velvovo_EGR_WS_ClienteDaWebPorCodigo_Get_Result

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Contacto As String
    Public Property Morada As String
    Public Property Localidade As String
    Public Property CodigoPostal As String
    Public Property Telefone As String
    Public Property Telemovel As String
    Public Property Nin As String
    Public Property ModoPagamento As String
    Public Property Vendedor As String
    Public Property BlocoNotas As String
    Public Property NumeroContribuinte As String
    Public Property Observacoes As String
    Public Property Email As String

End Class
