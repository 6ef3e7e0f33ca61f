' Replaces the contents of a MariaDB table with a full copy of a SQL Server view. Ejecutar first
' reads the whole view into a DataTable on its own connection. It then opens the destination
' connection and, in one transaction, deletes every row of the target table and bulk-copies the
' DataTable into it. If any step fails, the deletion is rolled back and the previous rows remain.
' Errors from either phase are logged through RegistrarLog and returned as the message. Nothing is
' returned on success and also when the environment check skips the run.
Imports System.Collections
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports MySqlConnector

''' <summary>
''' SELECT * desde la vista en SQL Server;
''' carga masiva en MariaDB en la tabla TablaMariaDestino.
''' </summary>
Public NotInheritable Class SincronizacionFacturasPendientesCompradores

    ''' <summary>
    ''' With SELECT *, the view's columns pass to the bulk copy unchanged, and MySqlBulkCopy maps
    ''' them to the destination columns by position.
    ''' </summary>
    Private Const SqlVistaOrigen As String = "SELECT * FROM dbo.vw_FacturasPendientesAprobarCompradores"
    ''' <summary> Tabla destino para metabase.</summary>
    Public Const TablaMariaDestino As String = "lanrato.vw_FacturasPendientesAprobarCompradores"
    Private Const IntervaloSincronizacionMs As Integer = 300000

    Private Sub New()
    End Sub

    ''' <summary>Período recurrente del timer de sincronización en Sistema (5 minutos).</summary>
    Public Shared ReadOnly Property IntervaloTimerMs As Integer
        Get
            Return IntervaloSincronizacionMs
        End Get
    End Property

    ''' <summary>
    ''' Importa todas las filas de la vista desde SQL Server y las bulk-inserta en MariaDB.
    ''' </summary>
    ''' <returns>Mensaje de error o Nothing si terminó OK.</returns>
    Public Shared Function Ejecutar(authId As String, permisos As ArrayList) As String
        ' Any environment value other than 0 skips the sync entirely and still reports success by
        ' returning Nothing.
        If Entorno_form.entorno <> 0 Then
            Return Nothing
        Else

            Dim dataSql As New DataTable()

            ' The source read finishes and its connection is disposed before MariaDB is touched,
            ' so a read failure returns without deleting anything.
            Try
                Using con As New Conexion_cuentacliente_sql()
                    con.Abrir()
                    Using adaptador As New SqlDataAdapter(SqlVistaOrigen, con.conexion_sql)
                        adaptador.SelectCommand.CommandTimeout = 0
                        adaptador.Fill(dataSql)
                    End Using
                End Using
            Catch ex As Exception
                RegistrarLog(authId, permisos, "SQL Server CuentaCliente: " & SqlVistaOrigen, ex)
                Return ex.Message
            End Try
            Dim conDestino As Conexion = Nothing
            Try
                conDestino = New Conexion(1)
                ' Opened here only if the new connection did not come back already open.
                If Not conDestino.isOpen() Then
                    conDestino.abrirConexion()
                End If
                ' Stored on the Conexion object so the Catch block can find the transaction and
                ' roll it back.
                conDestino.mytrans = conDestino.conexion.BeginTransaction()
                ' A DELETE can be undone by the transaction. The name is backtick-quoted for this
                ' statement, while the bulk copy gets it unquoted.
                Using cmdDel As New MySqlConnector.MySqlCommand("DELETE FROM " & CualificarTablaMaria(TablaMariaDestino), conDestino.conexion, conDestino.mytrans)
                    cmdDel.CommandTimeout = 0
                    cmdDel.ExecuteNonQuery()
                End Using
                ' If the view returns no rows, the delete still commits and the target is left
                ' empty.
                If dataSql.Rows.Count > 0 Then
                    Dim bulk As New MySqlConnector.MySqlBulkCopy(conDestino.conexion, conDestino.mytrans) With {
                        .DestinationTableName = TablaMariaDestino
                    }
                    ' Inserts run inside the same transaction, so a failure partway through undoes
                    ' both the inserts and the delete.
                    bulk.WriteToServer(dataSql)
                End If
                conDestino.mytrans.Commit()
                conDestino.mytrans.Dispose()
                conDestino.mytrans = Nothing
            Catch ex As Exception
                ' mytrans is still Nothing if the failure came before BeginTransaction, for
                ' example while creating or opening the connection, and then there is nothing to
                ' roll back.
                If conDestino IsNot Nothing AndAlso conDestino.mytrans IsNot Nothing Then
                    Try
                        conDestino.mytrans.Rollback()
                    Finally
                        conDestino.mytrans.Dispose()
                        conDestino.mytrans = Nothing
                    End Try
                End If
                RegistrarLog(authId, permisos, "MariaDB sync " & TablaMariaDestino, ex)
                Return ex.Message
            Finally
                If conDestino IsNot Nothing Then
                    ' Runs on both success and failure, after the transaction has been committed
                    ' or rolled back.
                    conDestino.cerrarConexion()
                End If
            End Try
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Example: "lanrato.vw_X" becomes "`lanrato`.`vw_X`". Any other shape is wrapped whole, as
    ''' given.
    ''' </summary>
    Private Shared Function CualificarTablaMaria(calificado As String) As String
        ' For example, "a.b.c" splits into three parts and falls through to the whole-name case.
        Dim p = calificado.Replace("`", "").Split("."c)
        If p.Length = 2 Then
            Return "`" & p(0) & "`.`" & p(1) & "`"
        End If
        ' Uses the original argument, so any backticks removed above are still present in this
        ' form.
        Return "`" & calificado & "`"
    End Function

    ''' <summary>
    ''' Logging is best effort: a failure while writing the log is swallowed, so the caller still
    ''' receives the original sync error.
    ''' </summary>
    Private Shared Sub RegistrarLog(authId As String, permisos As ArrayList, contexto As String, ex As Exception)
        Try
            Dim consultasLog As New Consultas(permisos, authId)
            ' Before going into the SQL literal, backslashes are doubled and single quotes become
            ' double quotes, so "can't" is stored as can"t. authId is inserted without quotes.
            consultasLog.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" &
                                         contexto.Replace("\", "\\").Replace("'", """") & "', '" &
                                         ex.Message.Replace("\", "\\").Replace("'", """") & "', " & authId & ", Now())")
        Catch
        End Try
    End Sub

End Class
