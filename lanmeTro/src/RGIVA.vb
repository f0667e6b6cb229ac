' Holds one row of the RGIVA entity set exposed by NextGcEntities. The four rates TX1 to TX4 pair
' by suffix with the flags I1 to I4 and the MOTIVO_ISENCAO fields.
Imports System.ComponentModel.DataAnnotations
Public Class RGIVA

    Public Property CODIGO As String
    Public Property DESCR As String
    Public Property TX1 As Decimal
    Public Property TX2 As Decimal
    Public Property TX3 As Decimal
    Public Property TX4 As Decimal
    Public Property MERCADO As Short
    Public Property I1 As Short
    Public Property I2 As Short
    Public Property I3 As Short
    Public Property I4 As Short
    Public Property ESPFIS As Short
    Public Property OBSFISC As String
    ''' <summary>
    ''' Nullable, so a row may carry no limit date.
    ''' </summary>
    Public Property DTLIMIT As Nullable(Of Date)
    Public Property ISO3166 As String
    Public Property MOTIVO_ISENCAO_TX1 As String
    Public Property MOTIVO_ISENCAO_TX2 As String
    Public Property MOTIVO_ISENCAO_TX3 As String
    Public Property MOTIVO_ISENCAO_TX4 As String

End Class
