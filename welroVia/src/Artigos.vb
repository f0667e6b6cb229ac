' Opens a context on the "P" connection when constructed. ActivaEmpresa can swap that context for
' one on another company's database, and FamiliasGet and Dispose then work on whichever context is
' current. Errors while switching are logged and returned in a Result rather than thrown.
Imports lanmeTro

''' <summary>
''' Reads articles and families from the company database. Dispose releases the context.
''' </summary>
Public Class Artigos
    Implements IDisposable
    Dim disposed As Boolean = False

    Private mDbContexto As NextGcEntities = Nothing
    Private mSettings As Settings = Nothing
    Private mLog As WinLogger = Nothing
    ''' <summary>
    ''' This starts as "RENVARIA" although the constructor opens "P", so ActivaEmpresa with "" or
    ''' "RENVARIA" keeps the "P" context.
    ''' </summary>
    Private mActualEmpresa As String = "RENVARIA"

    Sub New(ByRef Log As WinLogger, ByRef sett As Settings)
        MyBase.New()
        mSettings = sett
        mLog = Log
        mDbContexto = New NextGcEntities(mSettings("P"))
    End Sub

    ''' <summary>
    ''' Points the context at the company's database, as Documentos.ActivaEmpresa does.
    ''' </summary>
    Public Function ActivaEmpresa(ByVal Empresa As String) As Result
        Dim QueryResult = New Result(Result.EnumResultType.success, "")
        ' This runs before the Try, so an Empresa of Nothing throws to the caller instead of
        ' coming back as an error Result.
        Dim EmpresaCodigo As String = Empresa.ToUpper()
        Try
            If EmpresaCodigo = "" Then EmpresaCodigo = "RENVARIA"
            If EmpresaCodigo <> mActualEmpresa Then
                ' The new context is built before the old one is disposed, so if this throws, the
                ' old context and mActualEmpresa stay in use.
                Dim NovoContexto As New NextGcEntities(mSettings(EmpresaCodigo))
                mDbContexto.Dispose()
                mDbContexto = NovoContexto
                mActualEmpresa = EmpresaCodigo
            End If
        Catch ex As Exception
            QueryResult.resType = Result.EnumResultType.error
            QueryResult.resMessage = "ActivaEmpresa Erro : " + ex.Message
            If Not IsNothing(ex.InnerException) Then
                QueryResult.resMessage += vbCrLf + "Inner : " + ex.InnerException.Message
            End If
            mLog.LogInfo(QueryResult.resMessage, EventLogEntryType.Error, Nothing, True)
        End Try
        Return QueryResult
    End Function

    ''' <summary>
    ''' Every family of the active company, with no paging, in code order.
    ''' </summary>
    Public Function FamiliasGet() As List(Of velvovo_EGR_WS_FamiliasPaginados_Get_Result)
        ' ToList runs the procedure now, so the returned list does not depend on the context
        ' staying open.
        Return mDbContexto.velvovo_EGR_WS_FamiliasPaginados_Get(Nothing, Nothing, Nothing).ToList
    End Function

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                mDbContexto.Dispose()
            End If
        End If
        ' This is set even when disposing is False, so a later Dispose(True) leaves the context
        ' undisposed.
        disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
