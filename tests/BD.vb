Imports System.Configuration
Imports MySqlConnector

''' <summary>
''' Base of the tests that reach the servers of stubs/start.sh. Mono's settings provider reads the
''' entry assembly's .config, and a test domain has none: the program's settings are served here
''' from this test assembly's copy of src/app.config, and what the program saves is kept in memory.
''' </summary>
Public MustInherit Class ConServidores
    Shared Sub New()
        Dim proveedor As New AjustesDePrueba
        proveedor.Initialize("AjustesDePrueba", Nothing)
        Dim ajustes = BralaTro.My.MySettings.Default
        ajustes.Providers.Add(proveedor)
        For Each p As SettingsProperty In ajustes.Properties
            p.Provider = proveedor
        Next
        ajustes.Reload()
    End Sub

    Private Class AjustesDePrueba
        Inherits SettingsProvider

        Private ReadOnly guardados As New Dictionary(Of String, Object)
        Public Overrides Property ApplicationName As String = "BralaTro"

        Public Overrides Function GetPropertyValues(context As SettingsContext, collection As SettingsPropertyCollection) As SettingsPropertyValueCollection
            Dim valores As New SettingsPropertyValueCollection
            Dim seccion = CType(ConfigurationManager.GetSection("applicationSettings/BralaTro.My.MySettings"), ClientSettingsSection)
            For Each p As SettingsProperty In collection
                Dim valor As New SettingsPropertyValue(p)
                Dim elemento = seccion.Settings.Get(p.Name)
                SyncLock guardados
                    If guardados.ContainsKey(p.Name) Then
                        valor.PropertyValue = guardados(p.Name)
                    ElseIf elemento IsNot Nothing Then
                        valor.SerializedValue = elemento.Value.ValueXml.InnerText
                    End If
                End SyncLock
                valores.Add(valor)
            Next
            Return valores
        End Function

        Public Overrides Sub SetPropertyValues(context As SettingsContext, collection As SettingsPropertyValueCollection)
            SyncLock guardados
                For Each valor As SettingsPropertyValue In collection
                    guardados(valor.Name) = valor.PropertyValue
                Next
            End SyncLock
        End Sub
    End Class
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

''' <summary>Reads and restores rows behind the SQL Server stand-in, through the program's own connection.</summary>
Public Module Sage
    Public Function Valor(sql As String) As Object
        Using cnx As New BralaTro.Conexion_sage()
            cnx.Abrir()
            Return New System.Data.SqlClient.SqlCommand(sql, cnx.conexion_sage).ExecuteScalar()
        End Using
    End Function

    ''' <summary>A delivery note of the accounting package as "SuFacturaNo|DocumentoConta|StatusFacturado".</summary>
    Public Function Albaran(id As String) As String
        Return CStr(Valor("SELECT CONCAT([SuFacturaNo], '|', [DocumentoConta], '|', [StatusFacturado]) FROM [Logic].[dbo].[CabeceraAlbaranProveedor] WHERE [IdAlbaranPro] = '" & id & "'"))
    End Function
End Module
