Imports System.Data.SqlClient

''' <summary>
''' Holds a SQL Server connection created closed from the settings. Abrir and Cerrar check the state
''' first, so repeated calls do nothing, and Dispose ignores errors, which makes it safe to end a
''' Using block.
''' </summary>
Public Class Conexion_cuentacliente_sql
    Implements IDisposable
    Private _conexion_sql As SqlConnection
    Public ReadOnly Property conexion_sql As SqlConnection
        Get
            Return _conexion_sql
        End Get
    End Property

    Public Sub New()
        Dim cs = My.Settings.Conexion_cuentacliente_sql
        _conexion_sql = New SqlConnection(cs)
    End Sub

    Public Sub Abrir()
        If conexion_sql.State <> ConnectionState.Open Then conexion_sql.Open()
    End Sub

    Public Sub Cerrar()
        If conexion_sql.State <> ConnectionState.Closed Then conexion_sql.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Cerrar()
        Catch
        End Try
        Try
            conexion_sql.Dispose()
        Catch
        End Try
    End Sub

End Class
