Imports lanmeTro

''' <summary>
''' Reads customers' data from the company database on the "P" connection. Dispose releases the
''' context.
''' </summary>
Public Class Clientes
    Implements IDisposable
    Dim disposed As Boolean = False

    Private mDbContexto As NextGcEntities = Nothing

    ''' <summary>
    ''' Takes the caller's settings; nothing here writes to the log.
    ''' </summary>
    Sub New(ByRef Log As WinLogger, ByRef sett As Settings)
        MyBase.New()
        mDbContexto = New NextGcEntities(sett("P"))
    End Sub

    ''' <summary>
    ''' The code (CDMORADA) of the customer's address with that address and postal code, or ""
    ''' when the customer has none.
    ''' </summary>
    Public Function CodigoDaMorada(ByVal Terceiro As String, ByVal Morada As String, ByVal CodPostal As String) As String
        Dim Codigo As String = (From it In mDbContexto.MORADAS
                                Where it.TERCEIRO = Terceiro AndAlso it.MORADA = Morada AndAlso it.CDPOSTAL = CodPostal
                                Select it.CDMORADA).FirstOrDefault
        Return If(Codigo, "")
    End Function

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                mDbContexto.Dispose()
            End If
        End If
        disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
