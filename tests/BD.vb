Imports System.Configuration
Imports MySqlConnector

''' <summary>
''' Base of the tests that reach the servers of stubs/start.sh. Mono's settings provider reads the
''' entry assembly's .config, and a test domain has none, so the program's application settings
''' are loaded here from this test assembly's copy of src/app.config.
''' </summary>
Public MustInherit Class ConServidores
    Shared Sub New()
        Dim ajustes = GetType(BralaTro.Conexion).Assembly.GetType("BralaTro.My.MySettings")
        Dim porDefecto = CType(ajustes.GetProperty("Default").GetValue(Nothing), SettingsBase)
        Dim seccion = CType(ConfigurationManager.GetSection("applicationSettings/BralaTro.My.MySettings"), ClientSettingsSection)
        For Each ajuste As SettingElement In seccion.Settings
            porDefecto(ajuste.Name) = ajuste.Value.ValueXml.InnerText
        Next
    End Sub
End Class

''' <summary>Reads and cleans the MariaDB rows that a test checks, through the program's own connection.</summary>
Public Module BD
    Public Function Valor(sql As String, ParamArray parametros() As Object) As Object
        Dim cnx As New BralaTro.Conexion(1)
        Try
            Dim cmd As New MySqlCommand(sql, cnx.conexion)
            For i = 0 To parametros.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, parametros(i))
            Next
            Return cmd.ExecuteScalar()
        Finally
            cnx.cerrarConexion()
        End Try
    End Function

    Public Sub Ejecutar(sql As String, ParamArray parametros() As Object)
        Valor(sql, parametros)
    End Sub
End Module
