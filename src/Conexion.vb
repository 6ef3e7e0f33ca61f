Imports MySqlConnector
Imports System.Data.SqlClient
Imports System.Data

''' <summary>
''' Wraps one MySQL connection that the constructor opens, and builds every command against it and
''' the optional transaction in mytrans.
''' </summary>
Public Class Conexion

    Public conexion As MySqlConnector.MySqlConnection
    Public conectionString As String
    Public entorno As Entorno_form
    ''' <summary>
    ''' While set by a caller, every command built here runs inside this transaction; when it is
    ''' Nothing, commands run outside any transaction.
    ''' </summary>
    Public mytrans As MySqlConnector.MySqlTransaction
    Dim db As String

    ''' <summary>
    ''' When the shared Entorno_form.entorno is 1 the id is ignored and the preproduction setting is
    ''' used. Otherwise id 1 or 2 chooses the connection, and any other id leaves conexion as
    ''' Nothing, so reading ConnectionString then throws.
    ''' </summary>
    Sub New(ByVal id As Integer)
        Me.entorno = New Entorno_form
        If Entorno_form.entorno = 1 Then
            conexion = New MySqlConnector.MySqlConnection With {
                .ConnectionString = My.Settings.Conexion_intranet_preproduccion
            }
            db = "Preproduccion"
        Else

            Select Case id
                Case 1
                    conexion = New MySqlConnector.MySqlConnection With {
                        .ConnectionString = My.Settings.Conexion_intranet
                    }
                    db = "Produccion"
                Case 2
                    conexion = New MySqlConnector.MySqlConnection With {
                        .ConnectionString = "SERVER=192.168.10.20;DATABASE=CuentaCliente_19593;UID=importador;PWD=<PASSWORD>;"
                    }
                    db = "CuentaCliente_19593"
            End Select
        End If
        Me.conectionString = conexion.ConnectionString
        ' A MySQL error while opening is only shown to the user, and the object is still created
        ' with a closed connection; callers can check isOpen. Other exception types escape the
        ' constructor.
        Try
            conexion.Open()
        Catch ex As MySqlConnector.MySqlException
            MessageBox.Show("Error de Conexión a la Base de Datos: " + ex.Message)
            Return
        End Try

    End Sub

    ''' <summary>
    ''' The caller must close the reader, because a connection allows only one open reader at a time
    ''' and any other command on it fails until then.
    ''' </summary>
    Public Function consulta(ByVal sentenciaSql As String) As MySqlConnector.MySqlDataReader
        Return montadorSentencia(sentenciaSql).ExecuteReader
    End Function

    Public Function manipuladorDatos(ByVal sentenciaSql As String) As Integer
        Return montadorSentencia(sentenciaSql).ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Single builder for every statement here, so all commands share this connection and whatever
    ''' transaction is current when they are built.
    ''' </summary>
    Private Function montadorSentencia(ByVal sentenciaSql As String) As MySqlConnector.MySqlCommand
        Return New MySqlConnector.MySqlCommand With {
            .CommandText = sentenciaSql,
            .CommandType = CommandType.Text,
            .Connection = Me.conexion,
            .Transaction = Me.mytrans,
            .CommandTimeout = 0 '0 es indefinido
        }
    End Function

    ''' <summary>
    ''' LAST_INSERT_ID is kept per connection, so this must run on the same Conexion right after the
    ''' insert; it gives 0 if no insert has been made on it.
    ''' </summary>
    Function ultimo_id(ByVal tabla As String) As Long
        Dim result As Long
        ' The id of the last insert made on this connection.
        Dim cmd As MySqlConnector.MySqlCommand = montadorSentencia("SELECT LAST_INSERT_ID()")
        Dim dato As MySqlConnector.MySqlDataReader = cmd.ExecuteReader
        While dato.Read
            result = Long.Parse(dato.Item(0))
            Exit While
        End While
        dato.Close()
        Return result
    End Function

    ''' <summary>
    ''' Returns the chosen column of the most recent row by lastmodified for that id_union, or 0
    ''' when there is none. tabla and campo are joined into the SQL text, so they must be valid
    ''' table and column names.
    ''' </summary>
    Function id_update(ByVal tabla As String, ByVal campo As String, ByVal id_union As Integer) As Long
        Dim result As Long
        Dim dato As MySqlConnector.MySqlDataReader = Me.consulta("SELECT " & campo & " FROM " & tabla & " WHERE id_union = " & id_union & " ORDER BY lastmodified DESC LIMIT 1")
        While dato.Read
            result = Long.Parse(dato.Item(campo))
            Exit While
        End While
        dato.Close()
        Return result
    End Function

    ''' <summary>
    ''' Returns the name of the table's first column in the intranet schema, or "" when the table is
    ''' not found; a Nothing name is sent as "".
    ''' </summary>
    Function nombre_campo_id(ByVal tabla As String) As String
        Dim result As String = ""
        Dim query = "select column_name from information_schema.COLUMNS where TABLE_SCHEMA = 'intranet' and TABLE_NAME = @tabla and ordinal_position = 1"
        Dim cmd As MySqlConnector.MySqlCommand = montadorSentencia(query)
        cmd.Parameters.AddWithValue("@tabla", If(tabla, ""))
        Dim dato As MySqlConnector.MySqlDataReader = cmd.ExecuteReader
        While dato.Read
            result = dato.Item("column_name")
            Exit While
        End While
        dato.Close()
        Return result
    End Function

    ''' <summary>
    ''' Returns the first table_name read, or Nothing when the query yields no row.
    ''' </summary>
    Function tabla_ultima_accion() As String
        Dim result As String
        Dim dato As MySqlConnector.MySqlDataReader = Me.consulta("SELECT table_name FROM information_schema.`TABLES` WHERE LAST_INSERT_ID()")
        While dato.Read
            result = dato.Item("table_name")
            Exit While
        End While
        dato.Close()
        Return result
    End Function

    Sub cerrarConexion()
        conexion.Close()
    End Sub

    ''' <summary>
    ''' Open throws if the connection is already open, so calls must alternate with cerrarConexion.
    ''' </summary>
    Sub abrirConexion()
        conexion.Open()
    End Sub

    ''' <summary>
    ''' Only the Open state counts; Connecting, Broken and Closed all give False.
    ''' </summary>
    Function isOpen() As Boolean
        If Me.conexion.State = ConnectionState.Open Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
