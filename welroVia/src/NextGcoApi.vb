' Wraps a late-bound COM API for commercial documents, holding every object as Object. IniciarApi
' must succeed first: it starts a session object and creates an application-parameter object,
' which ParAplMoedaNacional and ParAplRegIvaNacional then read. Document objects come from
' NextDocumentoAlocar or NextDocumentoLer and are committed through NextDocumentoFinalizar. All
' COM objects are created by CreateNextApiObject and released through ReleaseComObject followed by
' GC.Collect. The session, the parameter object and mInitialized are shared state that Terminar,
' also reached through Dispose, ends and releases.
Imports System.IO
Imports System.Threading
Imports System.Data.Entity
Imports System.Xml.Linq


Public Class NextGcoApi
    Implements IDisposable


    Private Const cSageAPINameV1 As String = "SageApiNextPlus"
    Private Const cSageAPINameV2 As String = "SAGENGCOAPI"
    Private Const cSageAPINameV2016 As String = "SAGEBGCOAPI10"
    ''' <summary>
    ''' Prefix of every ProgID that CreateNextApiObject builds, for example
    ''' "SAGE1GCOAPI10.DocumentoComercial".
    ''' </summary>
    Private Const cSageAPINameV100C As String = "SAGE1GCOAPI10"

    Public Enum NextOrigemDocumento
        NaoIndicado
        NaoAplicavel
        Finalizado
        Preparacao
        genMotOriTSW
    End Enum


    ''' <summary>
    '''Objecto Global de API NEXT Connection
    ''' </summary>
    Private mNxtApi As Object = Nothing
    ''' <summary>
    ''' Set only at the end of a successful IniciarApi. The two ParApl properties call members on it
    ''' late-bound, so reading them while it is Nothing raises an exception.
    ''' </summary>
    Private mNxtParAplicacao As Object = Nothing
    ''' <summary>
    ''' True only after a session has started and the parameter object exists. While it is True,
    ''' IniciarApi skips all work and returns 0, and only then does Terminar act.
    ''' </summary>
    Private mInitialized As Boolean = False


    ' Flag: Has Dispose already been called?
    Private disposed As Boolean = False

    ' Protected implementation of Dispose pattern.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Terminar runs at most once, and only for an explicit Dispose. Any later call finds
        ' disposed already True and does nothing.
        If Not Me.disposed Then
            If disposing Then
                Me.Terminar()
            End If
        End If
        Me.disposed = True
    End Sub

    ' Implement IDisposable.
    ' Do not make this method Overridable.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private mSettings As Settings = Nothing

    Private mLog As WinLogger = Nothing

    ''' <summary>
    ''' Builds its own Settings and logger and points the logger's PercursoLog at the NxtPercursoLog
    ''' setting.
    ''' </summary>
    Public Sub New()
        mSettings = New Settings()
        mLog = New WinLogger("selteTiaTrace")

        mLog.PercursoLog = mSettings.NxtPercursoLog


    End Sub

    ''' <summary>
    ''' Keeps the caller's logger as given; its PercursoLog is not changed here.
    ''' </summary>
    Public Sub New(log As WinLogger)

        mSettings = New Settings()
        mLog = log
    End Sub

    ''' <summary>
    ''' The ByRef parameters are only read. The instance shares the caller's logger and Settings
    ''' objects, so the caller's later changes to them apply here too.
    ''' </summary>
    Public Sub New(ByRef Log As WinLogger, ByRef sett As Settings)
        mSettings = sett
        mLog = Log


    End Sub


    Public ReadOnly Property ParAplMoedaNacional As String
        Get
            Return mNxtParAplicacao.MoedaNacional
        End Get
    End Property

    Public ReadOnly Property ParAplRegIvaNacional As String
        Get
            Return mNxtParAplicacao.RegIvaNacional
        End Get
    End Property


    ''' <summary>
    ''' Because obj is ByRef, the caller's variable is set to Nothing even when ReleaseComObject
    ''' throws, as it does for Nothing or a non-COM object. GC.Collect runs in every case.
    ''' </summary>
    Public Sub NextDocumentoLibertaObjecto(ByRef obj As Object)
        Try


            Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' CreateNextApiObject already catches creation errors and returns Nothing, so callers must
    ''' test the result for Nothing.
    ''' </summary>
    Public Function NextDocumentoAlocar() As Object

        Dim oDoc As Object = Nothing

        mLog.LogInfo("NextDocumentoAlocar Inicio ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            oDoc = CreateNextApiObject("SageNGCOApi.DocumentoComercial")
        Catch ex As Exception
            mLog.LogInfo("NextDocumentoAlocar Erro " + ex.Message, EventLogEntryType.Error, 0, True)
            NextDocumentoLibertaObjecto(oDoc)
        End Try


        mLog.LogInfo("NextDocumentoAlocar Fim ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return oDoc
    End Function
    ''' <summary>
    ''' Same contract as NextDocumentoAlocar, but for a document-line object.
    ''' </summary>
    Public Function NextDocumentoLinhaAlocar() As Object

        Dim oDocLin As Object = Nothing

        mLog.LogInfo("NextDocumentoLinhaAlocar Inicio ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            oDocLin = CreateNextApiObject("SageNGCOApi.DocumentosGcLin")
        Catch ex As Exception
            mLog.LogInfo("NextDocumentoLinhaAlocar Erro " + ex.Message, EventLogEntryType.Error, 0, True)
            NextDocumentoLibertaObjecto(oDocLin)
        End Try


        mLog.LogInfo("NextDocumentoLinhaAlocar Fim ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return oDocLin
    End Function

    ''' <summary>
    ''' A non-empty sMsg marks failure. When Ler returns an error, the loaded object is still
    ''' returned with sMsg set, and the caller must release it. The result is Nothing only when
    ''' creation failed or an exception occurred.
    ''' </summary>
    Public Function NextDocumentoLer(ByVal sTpDoc As String, ByVal lNumDoc As Long, ByVal iSerie As Integer, ByVal iAno As Integer, ByRef sMsg As String) As Object

        Dim oDoc As Object = Nothing
        Dim lErr As Long = 0

        mLog.LogInfo("NextConn:NextDocumentoLer Inicio Tipo " + sTpDoc + " Serie " + iSerie.ToString + " Numero " + lNumDoc.ToString + " Ano " + iAno.ToString, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            sMsg = ""
            oDoc = CreateNextApiObject("SageNGCOApi.DocumentoComercial")
            If IsNothing(oDoc) Then
                sMsg = "Erro ao alocar documento comercial"
                mLog.LogInfo("NextConn:DocumentoGet " + sMsg, True)

            Else

                ' Ler returns 0 on success. Any other value counts as an error, and the object's
                ' UltimaMensagem supplies the text.
                lErr = oDoc.Ler(sTpDoc, lNumDoc, iSerie, iAno)

                If lErr = 0 Then


                Else
                    sMsg = "Erro ao ler documento: " & oDoc.UltimaMensagem
                    mLog.LogInfo("NextConn:DocumentoGet " + sMsg, True)

                End If
            End If
        Catch ex As Exception
            mLog.LogInfo("NextConn:NextDocumentoLer Erro " + ex.Message + " Inner " + If(ex.InnerException Is Nothing, "", ex.InnerException.Message), EventLogEntryType.Error, 0, True)
            NextDocumentoLibertaObjecto(oDoc)
        End Try


        mLog.LogInfo("NextConn:NextDocumentoLer Fim", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return oDoc


    End Function

    ''' <summary>
    ''' Sets Origem, then runs Validar; after that it runs either Inserir, plus Finalizar if
    ''' bFinalizar is set, or Alterar. The result is True only when the last step run returned 0.
    ''' Example: bCriar True, bFinalizar False, Validar 0 and Inserir 0 give True with an empty
    ''' sMsg. If Validar returns 5, nothing else runs and sMsg gets the combined error text.
    ''' </summary>
    Public Function NextDocumentoFinalizar(ByRef oDoc As Object, ByVal iOrigem As Integer, ByVal bCriar As Boolean, ByVal bFinalizar As Boolean, ByRef sMsg As String) As Boolean
        NextDocumentoFinalizar = False
        Dim lErr As Long
        Try

            oDoc.Origem = iOrigem

            lErr = oDoc.Validar()
            If lErr = 0 Then

                If bCriar Then

                    lErr = oDoc.Inserir()
                    If lErr = 0 Then

                        If bFinalizar Then
                            Dim sTipoDoc As String = ""
                            Dim lNumDoc As Long = 0
                            Dim iSerieDoc As Short = 0
                            Dim iAnoDoc As Short = 0

                            ' The document key is copied out first because the object is released
                            ' next and Finalizar needs the key.
                            sTipoDoc = oDoc.cab.TipoDocumento
                            lNumDoc = oDoc.cab.NossoNoDocumento
                            iSerieDoc = oDoc.cab.Serie
                            iAnoDoc = oDoc.cab.Ano
                            'Forcar re-load de documento para finalizar
                            NextDocumentoLibertaObjecto(oDoc)

                            ' oDoc is ByRef, so the caller now holds this fresh object. If
                            ' allocation returns Nothing, the Finalizar call throws, and the Catch
                            ' returns False with the exception text.
                            oDoc = NextDocumentoAlocar()

                            lErr = oDoc.Finalizar(iAnoDoc, sTipoDoc, iSerieDoc, lNumDoc)

                            If lErr = 0 Then
                                ' On success the API's log messages are only written to the log
                                ' and sMsg is cleared. On failure the text set below replaces
                                ' UltimaMensagem.
                                sMsg = oDoc.AllLogFileMessages
                                mLog.LogInfo("NextConn:NextDocumentoFinalizar " + sMsg, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                                sMsg = ""
                            Else
                                sMsg = oDoc.UltimaMensagem
                                mLog.LogInfo("NextConn:NextDocumentoFinalizar " + sMsg, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                            End If


                        End If


                    End If

                Else
                    'Alterar Documento
                    lErr = oDoc.Alterar()

                End If

            End If

            ' lErr holds the code of the last step that ran: Validar, Inserir, Finalizar or
            ' Alterar.
            If lErr = 0 Then
                sMsg = ""
                NextDocumentoFinalizar = True
            Else
                sMsg = "Erro ao finalizar documento comercial " & oDoc.AllLogFileMessages & " | " & oDoc.UltimaMensagem
            End If


        Catch ex As Exception

            ' The return value stays False, as set at the start.
            sMsg = "Erro ao finalizar documento. Erro " + ex.Message

        End Try


    End Function


    ''' <summary>
    ''' Returns 0 on success or when already started, 1 when the start fails or throws, 2 when the
    ''' parameter object can't be created, and 3 when the session object can't be created. A failed
    ''' first start is retried once, after 3 seconds, with the alternate user and password from
    ''' Settings.
    ''' </summary>
    Public Function IniciarApi(ByVal sPercWin As String, ByVal sFlLog As String, ByVal sEmp As String, ByVal sLogin As String, ByVal sPassword As String) As Long

        Dim sMsg As String = ""
        Dim lErr As Long = 0
        Dim lErrDiag As Long = 0
        Dim sMsgDiag As String = ""
        Dim sLogin2 As String = ""

        mLog.LogInfo("Next Api Iniciar Inicio: PercWin <" + sPercWin + "> PercLog <" + sFlLog + "> Empresa <" + sEmp + "> User <" + sLogin + "> Password <***>", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)


        sLogin2 = sLogin

        IniciarApi = 0
        If mInitialized = False Then

            'Intento inicial

            mNxtApi = CreateNextApiObject("SageNGCOApi.BaseNext")
            If Not IsNothing(mNxtApi) Then

                Try
                    ' Stored before starting so LoadNextErrorFromDiagnostico can find the
                    ' diagnostic file. The file name is appended directly, so sFlLog needs a
                    ' trailing separator: "C:\Logs\" gives "C:\Logs\Sage1GCOApi.xml".
                    Me.mPercNxtLog = sFlLog
                    mNxtApi.PercLOG = sFlLog
                    mNxtApi.PercIni = sPercWin
                    mNxtApi.Empresa = sEmp
                    mNxtApi.Login = sLogin2
                    mNxtApi.Password = sPassword

                    mLog.LogInfo("Next Api Iniciar ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

                    lErr = mNxtApi.Iniciar

                    mLog.LogInfo("Next Api Após Iniciar ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

                    If lErr <> 0 Then

                        mLog.LogInfo("Next Api Iniciar LOad Diagnostico ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                        LoadNextErrorFromDiagnostico(lErrDiag, sMsgDiag)


                        mLog.LogInfo("Next Api Iniciar Erro ao iniciar 1ª tentativa : " + sMsgDiag + " para o utilizador " + sLogin2, EventLogEntryType.Warning, 0, True)

                        ' lErr keeps the first attempt's error, so a second session object that
                        ' can't be created still counts as a failure.
                        mInitialized = True
                        ' The failed session is ended and released before a new session object is
                        ' created for the retry.
                        mNxtApi.Terminar()

                        If Not IsNothing(mNxtApi) Then
                            releaseObject(mNxtApi)
                        End If
                        mInitialized = False

                        Thread.Sleep(3000)
                        mNxtApi = CreateNextApiObject("SageNGCOApi.BaseNext")
                        If Not IsNothing(mNxtApi) Then

                            mNxtApi.PercLOG = sFlLog
                            mNxtApi.PercIni = sPercWin
                            mNxtApi.Empresa = sEmp
                            mNxtApi.Password = mSettings.NxtPassWordAlt
                            mNxtApi.Login = mSettings.NxtUserAlt
                            ' sLogin2 now names the alternate user, so the closing log line
                            ' reports the login that was actually used.
                            sLogin2 = mSettings.NxtUserAlt

                            lErr = mNxtApi.Iniciar
                            If lErr <> 0 Then
                                LoadNextErrorFromDiagnostico(lErrDiag, sMsgDiag)

                                mLog.LogInfo("Next Api Iniciar Erro ao iniciar 2ª tentativa : " + sMsgDiag + " para o utilizador " + sLogin2, EventLogEntryType.Warning, 0, True)
                            Else
                                mLog.LogInfo("Next Api Iniciar OK 2ª tentativa : para o utilizador " + sLogin2, EventLogEntryType.Warning, 0, True)

                            End If

                        End If
                    Else
                        mLog.LogInfo("Next Api Iniciar OK 1ª tentativa : para o utilizador " + sLogin2, EventLogEntryType.Warning, 0, True)
                    End If

                    ' Either start attempt can leave lErr non-zero; the session object is released
                    ' and the field cleared, so a later call starts again.
                    If lErr <> 0 Then
                        If Not IsNothing(mNxtApi) Then
                            releaseObject(mNxtApi)
                        End If
                        mNxtApi = Nothing
                        mInitialized = False

                        IniciarApi = 1
                        sMsg = "Não foi possivel iniciar a API"
                    Else

                        ' Created only after the session has started successfully.
                        mNxtParAplicacao = CreateNextApiObject("SageNGCOApi.ParametrosAplicacao")
                        If IsNothing(mNxtParAplicacao) Then
                            IniciarApi = 2
                            sMsg = "Não foi possivel iniciar a Parametros da Aplicãção da API"
                            ' The started session is ended and released, so a later call starts
                            ' again from scratch.
                            mNxtApi.Terminar()
                            releaseObject(mNxtApi)
                            mNxtApi = Nothing
                        Else
                            mInitialized = True
                        End If
                    End If

                Catch ex As Exception
                    ' Same cleanup as a failed start, returning 1. mPercNxtLog keeps the path
                    ' already stored.
                    mLog.LogInfo("Next Api erro " + ex.Message, EventLogEntryType.Error, 0, True)

                    sMsg = "Erro na inicialização da API : " + ex.Message
                    IniciarApi = 1
                    If Not IsNothing(mNxtApi) Then
                        releaseObject(mNxtApi)
                    End If
                    mNxtApi = Nothing
                    mInitialized = False
                End Try

            Else
                IniciarApi = 3
                sMsg = "Não foi possivel alocar Basenext"
                'Erro alocacao de objecto nex base

            End If
        End If
        ' A non-zero result is logged as an error; success is logged only when TipoLog is EmDebug.
        If IniciarApi <> 0 Then

            mLog.LogInfo("Next Api Iniciar Erro : " + sMsg, EventLogEntryType.Error, 0, True)
        Else
            mLog.LogInfo("Next Api Iniciar OK : " + sMsg, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        End If


        mLog.LogInfo("Next Api Iniciar Fim : PercWin <" + sPercWin + "> PercLog <" + sFlLog + "> Empresa <" + sEmp + "> User <" + sLogin2 + ">", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)


    End Function

    ''' <summary>
    ''' Acts only while mInitialized is True and the session object exists. It ends the session,
    ''' then releases the session and parameter objects. If any step throws, the error is logged and
    ''' mInitialized stays True.
    ''' </summary>
    Public Sub Terminar()

        If (mInitialized) Then


            If Not IsNothing(mNxtApi) Then

                Try
                    mNxtApi.Terminar()
                    releaseObject(mNxtApi)
                    releaseObject(mNxtParAplicacao)
                    mInitialized = False
                    mLog.LogInfo("Next Api libertada Com exito ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                Catch ex As Exception
                    mLog.LogInfo("Next Api Terminar Erro " + ex.Message, EventLogEntryType.Error, 0, True)

                End Try
            End If


        End If

    End Sub

    ''' <summary>
    ''' obj is ByVal, so setting it to Nothing affects only this copy. Callers that need the field
    ''' cleared do it themselves, as IniciarApi does with mNxtApi.
    ''' </summary>
    Private Sub releaseObject(ByVal obj As Object)
        Try
            Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Takes the text after the first dot, maps "BaseNext" in any case to "Base100C", and prefixes
    ''' cSageAPINameV100C. Examples: "SageNGCOApi.BaseNext" becomes "SAGE1GCOAPI10.Base100C", and
    ''' "A.B.C" becomes "SAGE1GCOAPI10.B.C". A name without a dot returns Nothing without trying.
    ''' Creation errors are logged, with HResult, and also return Nothing.
    ''' </summary>
    Public Function CreateNextApiObject(ByVal sObjectName As String) As Object
        Dim oObj As Object = Nothing
        Dim sTipo As String
        Dim iPos As Integer
        Dim sAPiName As String = String.Empty

        mLog.LogInfo("CreateNextApiObject Inicio " + sObjectName, EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        iPos = InStr(sObjectName, ".")
        If iPos > 0 Then
            Try
                sTipo = Mid(sObjectName, iPos + 1)

                sTipo = IIf(UCase(sTipo) = "BASENEXT", "Base100C", sTipo)

                sAPiName = cSageAPINameV100C + "." + sTipo
                oObj = CreateObject(sAPiName)

            Catch ex As Exception
                mLog.LogInfo("Erro ao instânciar na NEXT API o objecto " + sObjectName + "Mensagem " + ex.Message + " Erro Nº --->" + ex.HResult.ToString + "<--", EventLogEntryType.Error, 1, True)
                oObj = Nothing
            End Try
        End If

        mLog.LogInfo("CreateNextApiObject Fim " + sObjectName, EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return oObj

    End Function
    Private mPercNxtLog As String = ""
    ''' <summary>
    ''' Resets both outputs to 0 and "", then reads NUM and MSG from the first ERRO element found
    ''' anywhere in the file. Example:
    ''' &lt;ERRO&gt;&lt;NUM&gt;12&lt;/NUM&gt;&lt;MSG&gt;x&lt;/MSG&gt;&lt;/ERRO&gt; gives 12 and "x".
    ''' A missing file or an absent ERRO element leaves 0 and "".
    ''' </summary>
    Public Sub LoadNextErrorFromDiagnostico(ByRef lErrNum As Long, ByRef sErrTxt As String)
        Dim sFDiagnostico As String = ""
        Dim doc As XDocument = New XDocument
        Dim eErr As IEnumerable(Of XElement) = Nothing

        Try
            ' Uses the log folder stored by IniciarApi, so this must run after IniciarApi has set
            ' mPercNxtLog.
            sFDiagnostico = Me.mPercNxtLog + "Sage1GCOApi.xml"

            sErrTxt = ""
            lErrNum = 0

            If System.IO.File.Exists(sFDiagnostico) Then

                doc = XDocument.Load(sFDiagnostico)

                eErr = From el In doc.Descendants("ERRO")
                       Select el

                If eErr.Count > 0 Then
                    Dim xErro As XElement = eErr.First

                    ' A missing NUM yields Nothing, which Convert.ToInt64 turns into 0.
                    ' Non-numeric text throws, so the Catch logs it, and sErrTxt stays "" because
                    ' MSG is read after.
                    lErrNum = Convert.ToInt64(xErro.Descendants("NUM").Value)
                    sErrTxt = xErro.Descendants("MSG").Value

                End If

            End If


        Catch ex As Exception

            mLog.LogInfo("Erro ao ler diagnostico da API " + sFDiagnostico + "Mensagem " + ex.Message + " Erro Nº --->" + ex.HResult.ToString + "<--", EventLogEntryType.Error, 1, True)
        End Try

    End Sub


End Class
