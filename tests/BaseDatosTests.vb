Imports BralaTro

''' <summary>The rules the jobs rest on, through the real MariaDB of stubs/start.sh.</summary>
Public Class BaseDatosTests
    Inherits ConServidores
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own cif, "T" plus the first eight hex digits of a fresh GUID.
    ''' Rows that one test inserts can then be found and deleted without touching seed rows or rows
    ''' of other tests.
    ''' </summary>
    Private ReadOnly cif As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards. So every row carrying
    ''' this instance's cif is removed after each test, live rows and deleted history copies alike.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BD.Ejecutar("DELETE FROM lanrato_proveedores WHERE cif = @p0", cif)
    End Sub

    ''' <summary>
    ''' Columns added by name alone are String columns, so every value reaches insert_tabla as text.
    ''' Any typing, quoting or null handling the assertions observe comes from insert_tabla, not
    ''' from the table. is_habitual is given as "" to exercise the empty-to-null rule, and e_crear
    ''' as "1001" to check that a numeric column reads back as a number.
    ''' </summary>
    Private Function Proveedor(nombre As String, e_mail As String) As DataTable
        Dim dt As New DataTable
        For Each c In {"cif", "nombre", "e_mail", "is_habitual", "e_crear", "f_crear"}
            dt.Columns.Add(c)
        Next
        dt.Rows.Add(cif, nombre, e_mail, "", "1001", Now)
        Return dt
    End Function

    <Fact>
    Public Sub insert_tabla_de_Funciones_quotes_by_type_and_turns_empty_into_null()
        ' The name holds a single quote and a backslash, both special inside a MySQL string
        ' literal; the read-back must return it character for character.
        Dim id = New Funciones(New ArrayList, "1001").insert_tabla(Proveedor("O'Brien \ Hijos", "x@y.example"), "lanrato_proveedores")
        Assert.True(id > 0)
        Assert.Equal("O'Brien \ Hijos", BD.Valor("SELECT nombre FROM lanrato_proveedores WHERE id_proveedor = @p0", id))
        ' The "" written for is_habitual must be stored as NULL, which reads back as DBNull.
        Assert.IsType(Of DBNull)(BD.Valor("SELECT is_habitual FROM lanrato_proveedores WHERE id_proveedor = @p0", id))
        Assert.Equal(1001, CInt(BD.Valor("SELECT e_crear FROM lanrato_proveedores WHERE id_proveedor = @p0", id)))
    End Sub

    <Fact>
    Public Sub ultimo_id_is_the_insert_of_its_own_connection()
        ' This connection stays open while another insert runs in between, so the id it reports
        ' can be compared against a later row from a different client.
        Dim cnx As New Conexion(1)
        Dim insercion As New MySqlConnector.MySqlCommand("INSERT INTO lanrato_proveedores (cif, e_crear) VALUES (@cif, 1)", cnx.conexion)
        insercion.Parameters.AddWithValue("@cif", cif)
        insercion.ExecuteNonQuery()
        ' Another client inserts before the id is read.
        Call New Funciones(New ArrayList, "1001").insert_tabla(Proveedor("Otro SL", ""), "lanrato_proveedores")
        ' Only this connection's row has e_crear = 1, since Proveedor writes 1001. A match
        ' therefore proves that ultimo_id returned this connection's insert and not the later one.
        Assert.Equal(CLng(BD.Valor("SELECT id_proveedor FROM lanrato_proveedores WHERE cif = @p0 AND e_crear = 1", cif)), cnx.ultimo_id("lanrato_proveedores"))
        cnx.cerrarConexion()
    End Sub

    <Fact>
    Public Sub insert_tabla_de_Consultas_returns_the_new_id()
        ' The same empty-to-null rule is checked for Consultas, here through e_mail passed as "".
        Dim id = New Consultas(New ArrayList, "1001").insert_tabla(Proveedor("Consultas SL", ""), "lanrato_proveedores")
        Assert.Equal(cif, BD.Valor("SELECT cif FROM lanrato_proveedores WHERE id_proveedor = @p0", id))
        Assert.IsType(Of DBNull)(BD.Valor("SELECT e_mail FROM lanrato_proveedores WHERE id_proveedor = @p0", id))
    End Sub

    ''' <summary>
    ''' Shared check for both classes. It inserts a row, sends a change table holding only e_mail,
    ''' and expects the same id back. The live row (f_eliminar NULL) must hold the new address, and
    ''' a copy holding the old address must be marked deleted by user 1001. A count of 2 for the cif
    ''' proves there is exactly one history copy and no other extra row.
    ''' </summary>
    Private Sub ComprobarHistorico(actualizar As Func(Of DataTable, Integer, Integer))
        Dim id = New Funciones(New ArrayList, "1001").insert_tabla(Proveedor("Antes SL", "antes@x.example"), "lanrato_proveedores")
        Dim cambio As New DataTable
        cambio.Columns.Add("e_mail")
        cambio.Rows.Add("despues@x.example")

        Assert.Equal(id, actualizar(cambio, id))

        Assert.Equal("despues@x.example", BD.Valor("SELECT e_mail FROM lanrato_proveedores WHERE id_proveedor = @p0 AND f_eliminar IS NULL", id))
        Assert.Equal("antes@x.example", BD.Valor("SELECT e_mail FROM lanrato_proveedores WHERE cif = @p0 AND f_eliminar IS NOT NULL AND e_eliminar = 1001", cif))
        Assert.Equal(2L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_proveedores WHERE cif = @p0", cif)))
    End Sub

    <Fact>
    Public Sub update_insert_select_tabla_de_Funciones_keeps_a_deleted_copy()
        ComprobarHistorico(Function(dt, id) New Funciones(New ArrayList, "1001").update_insert_select_tabla(dt, "lanrato_proveedores", "id_proveedor", id))
    End Sub

    <Fact>
    Public Sub update_insert_select_tabla_de_Consultas_keeps_a_deleted_copy()
        ComprobarHistorico(Function(dt, id) New Consultas(New ArrayList, "1001").update_insert_select_tabla(dt, "lanrato_proveedores", "id_proveedor", id))
    End Sub

    <Fact>
    Public Sub update_insert_select_tabla_without_a_change_writes_nothing()
        Dim f As New Funciones(New ArrayList, "1001")
        Dim id = f.insert_tabla(Proveedor("Igual SL", "igual@x.example"), "lanrato_proveedores")
        Dim igual As New DataTable
        igual.Columns.Add("e_mail")
        igual.Rows.Add("igual@x.example")
        ' Sending the value already stored must return 0 and write no history copy, so the cif
        ' keeps its single row.
        Assert.Equal(0, f.update_insert_select_tabla(igual, "lanrato_proveedores", "id_proveedor", id))
        Assert.Equal(1L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_proveedores WHERE cif = @p0", cif)))
    End Sub

    <Fact>
    Public Sub consulta_string_gives_the_last_non_null_value_or_empty()
        Dim f As New Funciones(New ArrayList, "1001")
        Assert.Equal("facturas@empresa.example", f.consulta_string("SELECT cuenta_mail_solvirel FROM lanrato_configuracion WHERE id_cuenta_mail_solvirel = 1", "cuenta_mail_solvirel"))
        ' A NULL column must come back as "" rather than raising an error.
        Assert.Equal("", f.consulta_string("SELECT f_eliminar FROM lanrato_configuracion WHERE id_cuenta_mail_solvirel = 1", "f_eliminar"))
        ' No row has id -1, so this exercises the empty-result case, which must also give "".
        Assert.Equal("", New Consultas(New ArrayList, "1001").consulta_string("SELECT cif FROM lanrato_proveedores WHERE id_proveedor = -1", "cif"))
    End Sub

    <Fact>
    Public Sub a_statement_sql_server_refuses_returns_0_and_is_logged()
        Dim c As New Consultas(New ArrayList, "1001")
        ' A valid UPDATE that matches no row still returns 1, so the result reflects success
        ' rather than the affected row count.
        Assert.Equal(1, c.ejecutar_update_sage("UPDATE [Logic].[dbo].[CabeceraAlbaranProveedor] SET [StatusFacturado] = 0 WHERE [IdAlbaranPro] = 'NINGUNO';"))
        ' SQL Server refuses this statement because the table does not exist. The cif in its text
        ' makes the statement unique, so its log entry can be found afterwards.
        Assert.Equal(0, c.ejecutar_update_sage("UPDATE [Logic].[dbo].[NoExiste] SET [x] = 1 WHERE [y] = '" & cif & "';"))
        ' The logged ex column must name the missing table; the entry is located through the cif
        ' carried in descripcion.
        Assert.Contains("NoExiste", CStr(BD.Valor("SELECT ex FROM cptcn_log WHERE descripcion LIKE @p0", "%" & cif & "%")))
        ' Dispose never touches cptcn_log, so the log row is deleted here.
        BD.Ejecutar("DELETE FROM cptcn_log WHERE descripcion LIKE @p0", "%" & cif & "%")
    End Sub
End Class
