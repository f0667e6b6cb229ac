' Stand-in for SQL Server: this program's database is reached as "System.Data.SqlClient", and this
' configuration hands that provider name over to MariaDB through MySql.Data. The host's and the
' tests' config name it in <entityFramework codeConfigurationType=...>.

''' <summary>
''' Maps the invariant name System.Data.SqlClient to MySql.Data's factory and provider services,
''' and cleans the SQL Server connection string on its way to MySql.Data.
''' </summary>
Public Class MariaDbConfiguration
    Inherits DbConfiguration

    Public Sub New()
        SetProviderFactory("System.Data.SqlClient", New MySqlClientFactory())
        SetProviderServices("System.Data.SqlClient", New MySqlProviderServices())
        AddInterceptor(New MariaDbConnectionInterceptor())
    End Sub
End Class
