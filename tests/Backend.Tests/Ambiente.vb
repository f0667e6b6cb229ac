Imports System.Configuration
Imports System.Reflection

' The tests share one MariaDB and one ERP stand-in, and change the config's settings: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Puts the tests' data into the company databases and changes a setting for the length of a test.
''' </summary>
Friend Module Ambiente

    ''' <summary>
    ''' A context on the company's database, as Settings names it.
    ''' </summary>
    Friend Function Contexto(Empresa As String) As lanmeTro.NextGcEntities
        Dim Sett As New welroVia.Settings
        Return New lanmeTro.NextGcEntities(Sett(Empresa))
    End Function

    ''' <summary>
    ''' Runs Comando, its values as the parameters @p0, @p1..., in the database of the company
    ''' Empresa names, as NextApi reaches it.
    ''' </summary>
    Friend Sub Sql(Empresa As String, Comando As String, ParamArray Valores() As Object)
        Using Db = Contexto(Empresa)
            Db.Database.ExecuteSqlCommand(Comando, Valores)
        End Using
    End Sub

    ''' <summary>
    ''' Runs Acao with the config's appSettings key Chave set to Valor, then puts it back. Mono's
    ''' RefreshSection reloads nothing, so the value is changed in the configuration that the
    ''' running configuration system holds.
    ''' </summary>
    Friend Sub ComDefinicao(Chave As String, Valor As String, Acao As Action)
        Dim Sistema = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Dim Config = CType(Sistema.GetType().GetProperty("Configuration", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Sistema), Configuration)
        Dim Anterior = Config.AppSettings.Settings(Chave).Value
        Config.AppSettings.Settings(Chave).Value = Valor
        Try
            Acao()
        Finally
            Config.AppSettings.Settings(Chave).Value = Anterior
        End Try
    End Sub
End Module
