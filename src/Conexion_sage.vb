Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Same pattern for the Sage SQL Server connection, plus statement helpers. The constructor does
''' not open it, so Abrir or abrirConexion must come before any query.
''' </summary>
Public Class Conexion_sage
    Implements IDisposable

    ''' <summary>
    ''' SqlClient rejects commands without their Transaction set while a local transaction is
    ''' pending on the connection; montadorSentencia copies this field onto every command for that
    ''' reason.
    ''' </summary>
    Public mytrans As SqlTransaction
    Dim db As String
    Private _conexion_sage As SqlConnection
    Public ReadOnly Property conexion_sage As SqlConnection
        Get
            Return _conexion_sage
        End Get
    End Property

    Public Sub New()
        Dim cs = My.Settings.Conexion_sage
        _conexion_sage = New SqlConnection(cs)
        db = "Logic"
    End Sub

    Public Sub Abrir()
        If conexion_sage.State <> ConnectionState.Open Then conexion_sage.Open()
    End Sub

    Public Sub Cerrar()
        If conexion_sage.State <> ConnectionState.Closed Then conexion_sage.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Cerrar()
        Catch
        End Try
        Try
            conexion_sage.Dispose()
        Catch
        End Try
    End Sub

#Region "Conexion"
    ''' <summary>
    ''' The reader must be closed before the next command on this connection, unless the connection
    ''' string enables multiple active result sets.
    ''' </summary>
    Public Function consulta_sage(ByVal sentenciaSql As String) As SqlDataReader
        Return montadorSentencia(sentenciaSql).ExecuteReader
    End Function

    Public Function manipuladorDatos_sage(ByVal sentenciaSql As String) As Integer
        Return montadorSentencia(sentenciaSql).ExecuteNonQuery()
    End Function

    Private Function montadorSentencia(ByVal sentenciaSql As String) As SqlCommand
        Return New SqlCommand With {
            .CommandText = sentenciaSql,
            .CommandType = CommandType.Text,
            .Connection = conexion_sage,
            .Transaction = mytrans,
            .CommandTimeout = 0 '0 es indefinido
            }
    End Function

    ''' <summary>
    ''' IDENT_CURRENT returns the last identity generated for the table by any session, so inserts
    ''' made by others in between can be returned instead of this connection's own.
    ''' </summary>
    Function ultimo_id(ByVal tabla As String) As Long
        Dim result As Long
        Dim cmd As SqlCommand = montadorSentencia("SELECT IDENT_CURRENT(@tabla)")
        cmd.Parameters.AddWithValue("@tabla", If(tabla, ""))
        Dim dato As SqlDataReader = cmd.ExecuteReader
        While dato.Read
            result = Long.Parse(dato.Item(0))
            Exit While
        End While
        dato.Close()
        Return result
    End Function

    ''' <summary>
    ''' Returns the chosen column of the newest row by lastmodified for that id_union, or 0 when
    ''' none exists; tabla and campo go straight into the SQL text.
    ''' </summary>
    Function id_update(ByVal tabla As String, ByVal campo As String, ByVal id_union As Integer) As Long
        Dim result As Long
        Dim dato As SqlDataReader = Me.consulta_sage("SELECT TOP 1 " & campo & " FROM " & tabla & " WHERE id_union = " & id_union & " ORDER BY lastmodified DESC")
        While dato.Read
            result = Long.Parse(dato.Item(campo))
            Exit While
        End While
        dato.Close()
        Return result
    End Function

    ''' <summary>
    ''' Looks in information_schema for the intranet schema and returns the first column name, or ""
    ''' when no row matches.
    ''' </summary>
    Function nombre_campo_id(ByVal tabla As String) As String
        Dim result As String = ""
        Dim query = "select column_name from information_schema.COLUMNS where TABLE_SCHEMA = 'intranet' and TABLE_NAME = @tabla and ordinal_position = 1"
        Dim cmd As SqlCommand = montadorSentencia(query)
        cmd.Parameters.AddWithValue("@tabla", If(tabla, ""))
        Dim dato As SqlDataReader = cmd.ExecuteReader
        While dato.Read
            result = dato.Item("column_name")
            Exit While
        End While
        dato.Close()
        Return result
    End Function

    Function tabla_ultima_accion() As String
        Dim result As String
        Dim dato As SqlDataReader = consulta_sage("SELECT table_name FROM information_schema.`TABLES` WHERE LAST_INSERT_ID()")
        While dato.Read
            result = dato.Item("table_name")
            Exit While
        End While
        dato.Close()
        Return result
    End Function

    Sub cerrarConexion()
        conexion_sage.Close()
    End Sub

    Sub abrirConexion()
        conexion_sage.Open()
    End Sub

    Function isOpen() As Boolean
        If conexion_sage.State = ConnectionState.Open Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs on a new Conexion_sage of its own, so it neither uses this instance's connection nor
    ''' joins mytrans. Failures come back in the tuple instead of being thrown; for example, an
    ''' UPDATE touching 3 rows returns (True, 3, ""), while an error returns (False, 0, the
    ''' exception text).
    ''' </summary>
    Public Function EjecutarNonQueryConDetalle(ByVal sql As String) As (Exito As Boolean, Filas As Integer, [Error] As String)
        Try
            Using conexion As New Conexion_sage()
                conexion.Abrir()
                Using cmd As New SqlClient.SqlCommand(sql, conexion.conexion_sage)
                    ' Overrides the unlimited timeout used elsewhere in this class with 120
                    ' seconds for this call.
                    cmd.CommandTimeout = 120
                    Dim filas = cmd.ExecuteNonQuery()
                    Return (True, filas, "")
                End Using
            End Using
        Catch ex As SqlClient.SqlException
            Return (False, 0, ex.ToString())
        Catch ex As Exception
            Return (False, 0, ex.ToString())
        End Try
    End Function
#End Region


End Class
