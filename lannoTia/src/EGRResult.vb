Imports System.Runtime.Serialization

''' <summary>
''' Outcome of an operation, and the base of the records that carry one. resMessage holds the error
''' text, or "" on success.
''' </summary>
<DataContract()>
Public Class EGRResult
    <DataMember()> Public Property resType As EnumResultType
    <DataMember()> Public Property resMessage As String

    Public Sub New()
    End Sub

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
