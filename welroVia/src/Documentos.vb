' Wraps a database context and an API object for one active company, giving document queries and
' pass-through access to API document objects. Both constructors open a context from the "P"
' connection string and create the API object. ActivaEmpresa later swaps the context when the
' company code changes. ApiInicializar starts an API session for a company and ApiFinalizar ends
' it. Dispose releases both the API object and the context, and errors raised inside the Try
' blocks become a Result or a log entry instead of propagating.
Imports lanmeTro
Imports System.Runtime.InteropServices

Public Class Documentos
    Implements IDisposable
    ''' <summary>
    ''' Set by Dispose(Boolean) so the API object and the context are released at most once.
    ''' </summary>
    Dim disposed As Boolean = False

#Region "Variables miembro"
    ''' <summary>
    ''' ActivaEmpresa replaces this context and disposes the old one, so callers must not keep a
    ''' reference to it across a company switch.
    ''' </summary>
    Private mDbContexto As NextGcEntities = Nothing
    Private mSettings As Settings = Nothing
    Private mLog As WinLogger = Nothing
    Private mNxtApi As NextGcoApi = Nothing
    ' Variável em que se memoriza a empresa activa
    Private mActualEmpresa As String = "RENVARIA"
#End Region

#Region "Construtor"
    Sub New()
        MyBase.New()
        mSettings = New Settings()
        mLog = New WinLogger("selteTiaTrace")
        mLog.PercursoLog = mSettings.NxtPercursoLog
        ' The first context uses the "P" connection string. ActivaEmpresa reopens only when the
        ' upper-cased code differs from mActualEmpresa, so a first call with RENVARIA or an empty
        ' code keeps this context.
        mDbContexto = New NextGcEntities(mSettings("P"))
        mNxtApi = New NextGcoApi()
    End Sub

    ''' <summary>
    ''' Shares the caller's logger and settings instead of building new ones; unlike the
    ''' parameterless constructor, it does not set the log path.
    ''' </summary>
    Sub New(ByRef Log As WinLogger, ByRef sett As Settings)
        MyBase.New()
        mSettings = sett
        mLog = Log
        mDbContexto = New NextGcEntities(mSettings("P"))
        mNxtApi = New NextGcoApi()
    End Sub
#End Region

#Region "Empresas"
    ''' <summary>
    ''' Returns success both when the context was switched and when the code already matches. For
    ''' example, "abc" becomes "ABC", which differs from "RENVARIA", so mSettings("ABC") supplies
    ''' the new connection string. On failure the message includes any inner exception and is
    ''' logged.
    ''' </summary>
    Public Function ActivaEmpresa(ByVal Empresa As String) As Result
        Dim QueryResult = New Result(Result.EnumResultType.success, "")
        Dim EmpresaCodigo As String = Empresa.ToUpper()
        Dim ConnString As String = String.Empty
        Try
            If EmpresaCodigo = "" Then EmpresaCodigo = "RENVARIA"
            If EmpresaCodigo <> mActualEmpresa Then
                ' The old context is disposed only once the new one is built, so a failed switch
                ' leaves the current one in place.
                ConnString = mSettings(EmpresaCodigo)
                Dim NovoContexto As New NextGcEntities(ConnString)
                mDbContexto.Dispose()
                mDbContexto = NovoContexto
                ' The company code is updated last, so it changes only after the new context is in
                ' place.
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
#End Region

#Region "IDispose"
    ' Dispose para implementar Interface IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            ' The API object is released before the context, and both are released only when
            ' called with disposing True.
            If disposing Then
                mNxtApi.Dispose()
                mDbContexto.Dispose()
            End If
        End If
        disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Não alterar este código. Coloque o código de limpeza em Dipose(bool).
        Dispose(True)
        ' Dispose(True) has already released everything, so finalization is suppressed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Parametros"
    ''' <summary>
    ''' Both getters read the value from the API object on each call, and nothing is cached in this
    ''' class.
    ''' </summary>
    Public Function ApiParamMoedaNacional() As String
        Return mNxtApi.ParAplMoedaNacional
    End Function

    Public Function ApiParamRegimeIvaNacional() As String
        Return mNxtApi.ParAplRegIvaNacional
    End Function
#End Region

#Region "Documento"

#Region "Procura Documentos"
    ''' <summary>
    ''' Documentos do Processo
    ''' </summary>
    ''' <param name="Processo">Codigo do Processo a pesquisar</param>
    ''' <returns>lista de documentos contidos no processo</returns>
    Public Function DocumentosDoProcessoGet(ByVal Processo As String) As List(Of DOCGCCAB)
        ' Stays Nothing when the process has no documents or the query fails, so callers must test
        ' for Nothing rather than for an empty list.
        Dim lista As List(Of DOCGCCAB) = Nothing
        Dim DocList As IQueryable(Of DOCGCCAB)
        Dim msg As String = String.Empty
        ' The trace lines pass True as the last argument only when TipoLog is EmDebug, while error
        ' entries always pass True.
        mLog.LogInfo("Documentos::DocumentosDoProcessoGet Inicio", EventLogEntryType.Information, Nothing, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        ' Logs the data source and database of the current context, which show which company the
        ' query runs against.
        mLog.LogInfo("Documentos::DocumentosDoProcessoGet Conn " + mDbContexto.Database.Connection.DataSource + "/" + mDbContexto.Database.Connection.Database, EventLogEntryType.Information, Nothing, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Try
            ' Sorted by ANO, then TPDOC, SERIE and NNUMDOC, so the documents of a process come
            ' back in a stable order.
            DocList = (From it In mDbContexto.DOCGCCAB
                       Where it.PROCESSO = Processo
                       Select it).
                       OrderBy(Function(it) it.ANO).
                       ThenBy(Function(it) it.TPDOC).
                       ThenBy(Function(it) it.SERIE).
                       ThenBy(Function(it) it.NNUMDOC)
            ' Count and ToList each run the query against the database.
            If DocList.Count > 0 Then lista = DocList.ToList
        Catch ex As Exception
            msg = "Documentos::DocumentosDoProcessoGet Erro: " + ex.Message
            If Not IsNothing(ex.InnerException) Then
                msg += vbCrLf + "Inner : " + ex.InnerException.Message
            End If
            mLog.LogInfo(msg, EventLogEntryType.Error, Nothing, True)
        End Try
        mLog.LogInfo("Documentos::DocumentosDoProcessoGet Fim", EventLogEntryType.Information, Nothing, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return lista
    End Function

#End Region

#Region "Transferir Documento para Next"
    ''' <summary>
    ''' Passes obj to the API unchecked, whereas DocComLibertar and DocComLinhaLibertar skip
    ''' Nothing.
    ''' </summary>
    Public Sub DocumentoLibertaObjecto(ByVal obj As Object)
        mNxtApi.NextDocumentoLibertaObjecto(obj)
    End Sub
    ''' <summary>
    ''' These call the same API methods as DocComAlocar and DocComLinhaAlocar.
    ''' </summary>
    Public Function DocumentoAlocar() As Object
        Return mNxtApi.NextDocumentoAlocar()
    End Function
    Public Function DocumentoLinhaAlocar() As Object
        Return mNxtApi.NextDocumentoLinhaAlocar()
    End Function
    ''' <summary>
    ''' oDoc and sMsg are ByRef, so the API can hand back a different document object and a message;
    ''' the Boolean comes straight from NextDocumentoFinalizar.
    ''' </summary>
    Public Function DocumentoFinalizar(ByRef oDoc As Object, ByVal iOrigem As Integer, ByVal bCriar As Boolean, ByVal bFinalizar As Boolean, ByRef sMsg As String) As Boolean
        Return mNxtApi.NextDocumentoFinalizar(oDoc, iOrigem, bCriar, bFinalizar, sMsg)
    End Function

#End Region

#Region "Documentos de Compra"

#Region "Documento Compra Objectos"
    Public Function DocComLinhaAlocar() As Object
        Return mNxtApi.NextDocumentoLinhaAlocar()
    End Function
    Public Sub DocComLinhaLibertar(ByVal oLin As Object)
        If Not IsNothing(oLin) Then mNxtApi.NextDocumentoLibertaObjecto(oLin)
    End Sub
    Public Function DocComAlocar() As Object
        Return mNxtApi.NextDocumentoAlocar()
    End Function
    Public Sub DocComLibertar(ByVal oDoc As Object)
        If Not IsNothing(oDoc) Then mNxtApi.NextDocumentoLibertaObjecto(oDoc)
    End Sub
#End Region

#End Region

#Region "Api"
    ''' <summary>
    ''' A nonzero code from IniciarApi means the start failed. The diagnostic text is read into msg,
    ''' the session is ended at once, and an error Result carries the message. Only the exception
    ''' path writes to the log.
    ''' </summary>
    Public Function ApiInicializar(ByVal Empresa As String) As Result
        Dim QueryResult = New Result(Result.EnumResultType.success, "")
        Dim ErrorNumber As Long = 0
        Dim DiagnosticoErrorNumber As Long = 0
        Dim msg As String = ""
        Try
            ' Inicializa a API do next
            ErrorNumber = mNxtApi.IniciarApi(mSettings.NxtPercursoNextWin, mSettings.NxtPercursoLog, mSettings.NxtEmpresa(Empresa),
                                      mSettings.NxtUser, mSettings.NxtPassWord)
            If ErrorNumber <> 0 Then
                mNxtApi.LoadNextErrorFromDiagnostico(DiagnosticoErrorNumber, msg)
                ' Finaliza o objecto da Api
                mNxtApi.Terminar()
                QueryResult.resType = Result.EnumResultType.error
                QueryResult.resMessage = "Documentos::ApiInicializar Erro " + msg
            End If
        Catch ex As Exception
            QueryResult.resType = Result.EnumResultType.error
            QueryResult.resMessage = "Documentos::ApiInicializar Erro " + ex.Message
            mLog.LogInfo(QueryResult.resMessage, True)
        End Try
        Return QueryResult
    End Function

    ''' <summary>
    ''' Ends the session started by ApiInicializar; the API object itself is released only by
    ''' Dispose.
    ''' </summary>
    Public Sub ApiFinalizar()
        mNxtApi.Terminar()
    End Sub

#End Region

#End Region

End Class
