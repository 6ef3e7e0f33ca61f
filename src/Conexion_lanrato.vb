' Wraps a single MySQL connection that is opened in the constructor and shared by every command
' the class builds. Both consulta and manipuladorDatos_lanrato go through montadorSentencia, so
' each command uses that connection and whatever transaction mytrans holds at that moment. A
' caller that sets mytrans must have begun it on this same connection and clear it once it is
' done. Opening and closing after construction are left to the caller.
Imports MySqlConnector
Public Class Conexion_lanrato

    Public conexion As MySqlConnector.MySqlConnection
    Public conectionString As String
    Public entorno As New Entorno_form
    ''' <summary>
    ''' Nothing by default; while it is set, every command built here is enlisted in it.
    ''' </summary>
    Public mytrans As MySqlConnector.MySqlTransaction

    ''' <summary>
    ''' Opens the connection at once. If opening fails, a message box is shown and the object is
    ''' still returned with the connection closed, so callers should check isOpen_lanrato before use.
    ''' </summary>
    Sub New()

        conexion = New MySqlConnector.MySqlConnection
        conexion.ConnectionString = "server=192.168.10.20;database=CuentaCliente_19593;uid=importador;pwd=<password>;port=3306;SslMode=Required;UseCompression=True;persistsecurityinfo=True"
        conectionString = conexion.ConnectionString
        Try
            conexion.Open()
        Catch ex As MySqlConnector.MySqlException
            Windows.Forms.MessageBox.Show("Error de Conexión a la Base de Datos: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' The returned reader stays open on the shared connection, so the caller must close it before
    ''' running another command on this object.
    ''' </summary>
    Function consulta(sentenciaSql As String) As MySqlConnector.MySqlDataReader

        Return Me.montadorSentencia(sentenciaSql).ExecuteReader

    End Function

    Private Function montadorSentencia(sentenciaSql As String) As MySqlConnector.MySqlCommand

        Dim realizadorSentencia As New MySqlConnector.MySqlCommand

        With realizadorSentencia

            .CommandText = sentenciaSql
            .CommandType = CommandType.Text
            .Connection = Me.conexion
            .Transaction = Me.mytrans
            ' Zero removes the command timeout, so long statements wait for as long as they take.
            .CommandTimeout = 0

        End With

        Return realizadorSentencia

    End Function

    Function manipuladorDatos_lanrato(sentenciaSql As String) As Integer

        ' Returns the number of rows affected, as reported by the server.
        Return Me.montadorSentencia(sentenciaSql).ExecuteNonQuery

    End Function
    Public Sub cerrarConexion_lanrato()

        Me.conexion.Close()

    End Sub
    Public Sub abrirConexion_lanrato()

        Me.conexion.Open()

    End Sub
    Public Function isOpen_lanrato() As Boolean

        ' Any state other than Open, such as Closed or Broken, counts as not open.
        Return If(Me.conexion.State = ConnectionState.Open, True, False)

    End Function
End Class
