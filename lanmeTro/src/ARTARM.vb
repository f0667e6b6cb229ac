''' <summary>
''' Stock of one article in one warehouse.
''' </summary>
Public Class ARTARM
    Public Property ARTIGO As String
    Public Property ARMAZEM As String
    Public Property STOCK As Decimal
End Class
