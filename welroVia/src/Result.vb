''' <summary>
''' Carries an outcome kind and a message back from operations, so callers check resType instead of
''' catching exceptions.
''' </summary>
Public Class Result
    Public Property resType As EnumResultType
    Public Property resMessage As String
    Public Sub New([Type] As EnumResultType, Message As String)
        resType = [Type]
        resMessage = Message
    End Sub
    Public Enum EnumResultType
        success = 0
        [error] = 1
        warning = 2
    End Enum
End Class
