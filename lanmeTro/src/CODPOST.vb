''' <summary>
''' Plain record with no validation; either property may be Nothing.
''' </summary>
Public Class CODPOST

#Region "Property"

    ''' <summary>
    ''' Codice postale
    ''' </summary>
    Public Property COD As String

    ''' <summary>
    ''' Description that goes with the code in COD.
    ''' </summary>
    Public Property DESCR As String

#End Region

End Class
