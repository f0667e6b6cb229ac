''' <summary>
''' An article. The prices PVP1 to PVP3 are kept without VAT; IVA is the VAT rate in percent.
''' </summary>
Public Class ARTIGOS
    Public Property CODIGO As String
    Public Property DESCR As String
    Public Property IVA As Short
    Public Property ENCMIN As Decimal
    Public Property GRUPO As String
    Public Property FAMILIA As String
    Public Property SUBFAM As String
    Public Property UNIDADE As String
    Public Property ULTPRCMP As Decimal
    Public Property PVP1 As Decimal
    Public Property PVP2 As Decimal
    Public Property PVP3 As Decimal
    Public Property OBSERV As String
    Public Property BLNOTAS As String
    Public Property DESCRRTF As String
End Class
