' Stand-in for the ERP's COM API (ParametrosAplicacao): the application's parameters.

''' <summary>
''' The national currency and VAT regime, and the national VAT rate that lines take by default.
''' </summary>
<ProgId("SAGE1GCOAPI10.ParametrosAplicacao")>
Public Class ParametrosAplicacao
    Public Const TaxaIvaNacional As Double = 23

    Public ReadOnly Property MoedaNacional As String = "EUR"
    Public ReadOnly Property RegIvaNacional As String = "NAC"
End Class
