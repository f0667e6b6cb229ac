''' <summary>
''' A warehouse; its code is the key that ARTARM rows name.
''' </summary>
Public Class ARMAZENS
    Public Property CODIGO As String
End Class
