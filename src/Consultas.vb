Imports System.Data
Imports MySqlConnector

''' <summary>
''' Every method opens its own Conexion or Conexion_sage and closes it in a Finally block, so no
''' connection is shared between calls. Most failures are written to cptcn_log through
''' ejecutar_insert instead of being rethrown, so callers mostly see a default value rather than an
''' exception.
''' </summary>
Public Class Consultas
    ''' <summary>
    ''' Concatenated unquoted into every cptcn_log insert as e_crear and into e_eliminar for history
    ''' copies, so it must be text that reads as a SQL value on its own.
    ''' </summary>
    Public _auth_id As String
    Public _permisos As ArrayList

    Public Sub New(permisos As ArrayList, _auth_id As String)
        Me._permisos = permisos
        Me._auth_id = _auth_id
    End Sub

    ''' <summary>
    ''' Runs sql on connection 1 and returns the distinct values of column campo in first-seen
    ''' order; rows "A", "B", "A" give ["A", "B"]. Unlike the other query methods, exceptions are
    ''' not logged here: they leave the method after Finally closes the connection.
    ''' </summary>
    Public Function consulta_lista_string_campo_definido(sql As String, campo As String) As List(Of String)
        Dim lista_ As New List(Of String)


        Dim cnx As New Conexion(1)
        If cnx.isOpen = False Then
            cnx.abrirConexion()
        End If

        Try
            Dim dr As MySqlDataReader = cnx.consulta(sql)

            While dr.Read()
                Dim cadena As String = ""
                cadena = dr(campo)
                ' Contains is a linear search, so de-duplication costs grow with the square of the
                ' row count.
                If Not lista_.Contains(cadena) Then
                    lista_.Add(cadena)
                End If

            End While
            dr.Close()
        Finally
            cnx.cerrarConexion()
        End Try

        Return lista_
    End Function


    ''' <summary>
    ''' Fills a DataTable through a MySqlDataAdapter on the given connection id. On any error the
    ''' statement and message are logged and the table is returned as it stands, usually empty, so
    ''' callers cannot tell a failure from a query with no rows.
    ''' </summary>
    Public Function consulta_datatable(id_conexion As Integer, sql As String) As DataTable
        Dim table As New DataTable
        Dim cnx As New Conexion(id_conexion)
        Try
            If cnx.isOpen = False Then
                cnx.abrirConexion()
            End If

            Dim dataadapter As New MySqlDataAdapter(sql, cnx.conexion)
            dataadapter.Fill(table)

        Catch ex As Exception
            ' Single quotes in the statement and in the message become double quotes so both fit
            ' inside the quoted literals; a message such as Unknown column 'x' is stored as
            ' Unknown column "x". The same log statement is repeated in the methods below.
            Me.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" & sql.Replace("'", """") & "', '" & ex.Message.Replace("'", """") & "', " & _auth_id & ", Now())")

        Finally
            cnx.cerrarConexion()
        End Try

        Return table
    End Function

    ''' <summary>
    ''' Returns campo from the last row whose value is not NULL, because each row overwrites
    ''' variable; rows "a", NULL, "b" give "b" and rows "a", NULL give "a". No rows, all NULL or an
    ''' error give "".
    ''' </summary>
    Public Function consulta_string(sql As String, campo As String) As String
        Dim variable As String = ""
        Dim cnx As New Conexion(1)
        Try
            If cnx.isOpen = False Then
                cnx.abrirConexion()
            End If

            Dim oReader As MySqlDataReader = cnx.consulta(sql)
            If oReader.HasRows = False Then
                oReader.Close()
                ' Finally still runs on this early return, so the connection is closed.
                Return variable
            End If

            While oReader.Read()
                If Not IsDBNull(oReader(campo)) Then
                    variable = oReader(campo)

                End If
            End While

            oReader.Close()
        Catch ex As Exception
            Me.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" & sql.Replace("'", """") & "', '" & ex.Message.Replace("'", """") & "', " & _auth_id & ", Now())")

        Finally
            cnx.cerrarConexion()
        End Try
        Return variable

    End Function

    ''' <summary>
    ''' Returns the key generated by the insert, -1 when the reader has no rows, and 0 after an
    ''' error because id starts at 0.
    ''' </summary>
    Public Function ejecutar_insert(sql As String) As Integer
        Dim id As Integer
        Dim cnx As New Conexion(1)
        Try
            If cnx.isOpen = False Then
                cnx.abrirConexion()
            End If
            ' MySQL keeps LAST_INSERT_ID per connection, so it is read in the same command and on
            ' the same connection as the insert. sql now carries this suffix, and the log entry
            ' and the StartsWith check below see the longer text.
            sql = sql & "; " & "SELECT LAST_INSERT_ID()"

            Dim oReader As MySqlDataReader = cnx.consulta(sql)
            If oReader.HasRows = False Then
                oReader.Close()
                Return -1
            End If

            While oReader.Read()
                ' The column name is the text of the selected expression.
                If Not IsDBNull(oReader("LAST_INSERT_ID()")) Then
                    id = oReader("LAST_INSERT_ID()")
                End If
            End While

            oReader.Close()
        Catch ex As Exception
            ' A failing log insert is not logged again, or it would call itself without end.
            If Not sql.StartsWith("INSERT INTO cptcn_log") Then Me.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" & sql.Replace("'", """") & "', '" & ex.Message.Replace("'", """") & "', " & _auth_id & ", Now())")

        Finally
            cnx.cerrarConexion()

        End Try
        Return id

    End Function

    ''' <summary>
    ''' Returns 1 when manipuladorDatos raises nothing and 0 after a logged exception. A statement
    ''' that matches no rows still returns 1.
    ''' </summary>
    Public Function ejecutar_update(sql As String) As Integer
        Dim cnx As New Conexion(1)
        Dim salida As Integer = 1
        Try
            If cnx.isOpen = False Then
                cnx.abrirConexion()
            End If
            cnx.manipuladorDatos(sql)
        Catch ex As Exception
            salida = 0
            ' Finally calls cerrarConexion again on this path, so it runs twice after a failure.
            cnx.cerrarConexion()
            Me.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" & sql.Replace("'", """") & "', '" & ex.Message.Replace("'", """") & "', " & _auth_id & ", Now())")

        Finally
            cnx.cerrarConexion()
        End Try
        Return salida
    End Function

    ''' <summary>
    ''' Same contract as ejecutar_update but through Conexion_sage; its failures are logged through
    ''' ejecutar_insert on connection 1, not on the connection that failed.
    ''' </summary>
    Public Function ejecutar_update_sage(sql As String) As Integer
        Dim cnx As New Conexion_sage()
        Dim salida As Integer = 1
        Try
            If cnx.isOpen = False Then
                cnx.abrirConexion()
            End If
            cnx.manipuladorDatos_sage(sql)
        Catch ex As Exception
            salida = 0
            cnx.cerrarConexion()
            Me.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" & sql.Replace("'", """") & "', '" & ex.Message.Replace("'", """") & "', " & _auth_id & ", Now())")

        Finally
            cnx.cerrarConexion()
        End Try
        Return salida
    End Function

    ''' <summary>
    ''' Builds an INSERT for tabla from the first row of dt, with each value turned into a SQL
    ''' literal by its column type. Returns the new key from ejecutar_insert, or 0 when no field is
    ''' marked as changed.
    ''' </summary>
    Public Function insert_tabla(dt As DataTable, tabla As String) As Integer
        Dim id As Integer

        Dim tds As New Hashtable
        Dim htbu As New Hashtable
        Dim valores_n As New Hashtable()

        Dim dif As New List(Of Hashtable)

        tds = data_type_schema(tabla)
        valores_n = valores_news(dt)
        ' htbu stays empty here; in insert mode valores_after marks each matched field as changed
        ' without reading it.
        dif = valores_after(tds, htbu, valores_n, "insert")

        Dim sql As String = Nothing
        Dim campos_ins As String = Nothing
        Dim valores_ins As String = Nothing
        Dim cambio As Boolean = False


        ' Any single field with cambio "True" is enough to go on and write the insert.
        For i = 0 To dif.Count - 1
            Dim registro As New Hashtable()
            registro = dif(i)
            For Each registro_ As DictionaryEntry In registro
                If registro_.Key = "cambio" AndAlso registro_.Value = "True" Then
                    cambio = True
                End If
            Next
        Next

        If cambio = True Then
            For i = 0 To dif.Count - 1
                Dim registro As New Hashtable()
                registro = dif(i)
                Dim campo_ins As String = Nothing
                Dim valor_ins As String = Nothing

                For Each registro_ As DictionaryEntry In registro
                    If registro_.Key = "campo" Then
                        campo_ins = registro_.Value
                    ElseIf registro_.Key = "new" Then
                        valor_ins = registro_.Value
                    End If
                Next

                ' Fields and values are both prepended in the same step, so they stay aligned even
                ' though the order is reversed; fields a then b give "b, a, " before trimming.
                campos_ins = campo_ins & ", " & campos_ins
                valores_ins = valor_ins & ", " & valores_ins
            Next

            ' Drops the trailing ", " left by the last prepend, so "b, a, " becomes "b, a".
            campos_ins = campos_ins.Substring(0, campos_ins.Length - 2)
            valores_ins = valores_ins.Substring(0, valores_ins.Length - 2)
            Try
                sql = "INSERT INTO " & tabla & " (" & campos_ins & ") VALUES (" & valores_ins & ")"
                ' ejecutar_insert catches and logs its own failures, so a failed insert shows up
                ' as 0 or -1 in id rather than in this Catch.
                id = ejecutar_insert(sql)

            Catch ex As Exception
                MsgBox("Excepcion: " & ex.Message)
                Me.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" & sql.Replace("'", """") & "', '" & ex.Message.Replace("'", """") & "', " & _auth_id & ", Now())")

            End Try
        End If
        Return id

    End Function

    ''' <summary>
    ''' Reads the live row with this id, converts old and new values into SQL literals and compares
    ''' them. If any field differs, the UPDATE sets every matched field, not only the changed ones.
    ''' Returns id when ejecutar_update reports 1; it returns 0 when nothing changed or the update
    ''' fails.
    ''' </summary>
    Public Function update_tabla(dt As DataTable, tabla As String, campo_id As String, id As Integer) As Integer
        Dim salida As Integer

        Dim tds As New Hashtable
        Dim htbu As New Hashtable
        Dim valores_n As New Hashtable()

        Dim dif As New List(Of Hashtable)

        tds = data_type_schema(tabla)
        ' With no live row for this id, valores_before_update reads Rows(0) of an empty table and
        ' throws, and the exception leaves this method.
        htbu = valores_before_update(tabla, campo_id, id)
        valores_n = valores_news(dt)
        dif = valores_after(tds, htbu, valores_n, "update")

        Dim sql As String = Nothing
        Dim campos_upd As String = Nothing
        Dim campo_upd As String = Nothing
        Dim cambio As Boolean = False

        For i = 0 To dif.Count - 1
            Dim registro As New Hashtable()
            registro = dif(i)
            For Each registro_ As DictionaryEntry In registro
                If registro_.Key = "cambio" AndAlso registro_.Value = "True" Then
                    cambio = True
                End If
            Next
        Next

        If cambio = True Then
            For i = 0 To dif.Count - 1
                Dim registro As New Hashtable()
                registro = dif(i)
                Dim campo_upd2 As String = Nothing
                Dim valor_upd As String = Nothing

                For Each registro_ As DictionaryEntry In registro
                    If registro_.Key = "campo" Then
                        campo_upd2 = registro_.Value
                    ElseIf registro_.Key = "new" Then
                        valor_upd = registro_.Value
                    End If
                Next
                ' Each field adds "campo = valor, ". With nombre 'X' and importe 3.5 the trimmed
                ' list is "nombre = 'X', importe = 3.5", in Hashtable order.
                campo_upd = campo_upd2 & " = " & valor_upd & ", "

                campos_upd = campos_upd & campo_upd
            Next
            campos_upd = campos_upd.Substring(0, campos_upd.Length - 2)

            Try
                ' id is an Integer, so it is appended as bare digits.
                sql = "UPDATE " & tabla & " SET " & campos_upd & " WHERE " & campo_id & " = " & id
                If ejecutar_update(sql) = 1 Then salida = id
            Catch ex As Exception
                MsgBox("Excepcion: " & ex.Message)
                Me.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" & sql.Replace("'", """") & "', '" & ex.Message.Replace("'", """") & "', " & _auth_id & ", Now())")
            End Try

        End If

        Return salida

    End Function

    ''' <summary>
    ''' Keeps history before updating. If any field changed, the current row is copied into a new
    ''' row, and that copy is stamped with f_eliminar and e_eliminar. The original id is then
    ''' updated in place, so it always holds the latest data while the stamped copies hold earlier
    ''' values. The copy has to come before the update or it would hold the new values. Returns id
    ''' on success and 0 otherwise.
    ''' </summary>
    Public Function update_insert_select_tabla(dt As DataTable, tabla As String, campo_id As String, id As Integer) As Integer
        Dim salida As Integer
        Dim tds As New Hashtable
        Dim htbu As New Hashtable
        Dim valores_n As New Hashtable()

        Dim dif As New List(Of Hashtable)

        tds = data_type_schema(tabla)
        htbu = valores_before_update(tabla, campo_id, id)
        valores_n = valores_news(dt)
        dif = valores_after(tds, htbu, valores_n, "update")

        Dim sql As String = Nothing
        Dim campos_upd As String = Nothing
        Dim campo_upd As String = Nothing
        Dim cambio As Boolean = False

        For i = 0 To dif.Count - 1
            Dim registro As New Hashtable()
            registro = dif(i)
            For Each registro_ As DictionaryEntry In registro
                If registro_.Key = "cambio" AndAlso registro_.Value = "True" Then
                    cambio = True
                    ' Exit For leaves only the inner loop; the outer loop keeps going, but cambio
                    ' stays True.
                    Exit For

                End If
            Next
        Next

        If cambio = True Then
            For i = 0 To dif.Count - 1
                Dim registro As New Hashtable()
                registro = dif(i)
                Dim campo_upd2 As String = Nothing
                Dim valor_upd As String = Nothing

                For Each registro_ As DictionaryEntry In registro
                    If registro_.Key = "campo" Then
                        campo_upd2 = registro_.Value
                    ElseIf registro_.Key = "new" Then
                        valor_upd = registro_.Value
                    End If
                Next
                campo_upd = campo_upd2 & " = " & valor_upd & ", "

                campos_upd = campos_upd & campo_upd
            Next
            campos_upd = campos_upd.Substring(0, campos_upd.Length - 2)

            Try
                ' The key column is left out of the list so the copied row gets a new key from the
                ' table.
                Dim campos_t As String = Me.string_campos_schema(tabla, campo_id)
                sql = "INSERT INTO " & tabla & " (" & campos_t & ") SELECT " & campos_t & " FROM " & tabla & " WHERE " & campo_id & " = " & id

                ' idinsert is the key of the copy, taken from LAST_INSERT_ID.
                Dim idinsert As Integer = ejecutar_insert(sql)
                ' Without its history copy the original is left as it was.
                If idinsert <= 0 Then Return 0
                ' The result of this stamp is not checked, so the update below runs even if
                ' stamping fails.
                sql = "UPDATE " & tabla & " SET f_eliminar = Now(), e_eliminar = " & Me._auth_id & " WHERE " & campo_id & " = " & idinsert
                ejecutar_update(sql)

                sql = "UPDATE " & tabla & " SET " & campos_upd & " WHERE " & campo_id & " = " & id
                If ejecutar_update(sql) = 1 Then salida = id
            Catch ex As Exception
                MsgBox("Excepcion: " & ex.Message)
                Me.ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" & sql.Replace("'", """") & "', '" & ex.Message.Replace("'", """") & "', " & _auth_id & ", Now())")
                salida = 0

            End Try

        End If

        Return salida

    End Function

    ''' <summary>
    ''' Maps each column name of tabla in the intranet schema to its DATA_TYPE text, which
    ''' convertir_dato then matches in its Select Case. An unknown table, or a failed query that
    ''' consulta_datatable has logged, gives an empty Hashtable.
    ''' </summary>
    Public Function data_type_schema(tabla As String) As Hashtable
        Dim dt_of_schema_string As New DataTable

        dt_of_schema_string = Me.consulta_datatable(1, "SELECT COLUMN_NAME, DATA_TYPE FROM information_schema.COLUMNS WHERE TABLE_SCHEMA='intranet' and TABLE_NAME = '" & tabla & "'")

        Dim ht_tipos_schm As New Hashtable
        For Each row As DataRow In dt_of_schema_string.Rows
            ht_tipos_schm.Add(row("COLUMN_NAME"), row("DATA_TYPE"))
        Next

        Return ht_tipos_schm
    End Function
    ''' <summary>
    ''' Comma list of all columns of tabla except campo_id, built by prepending, so the order is
    ''' reversed from the information_schema rows. If no column remains, salida is "" and Substring
    ''' with length -2 throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function string_campos_schema(tabla As String, campo_id As String) As String
        Dim dt_of_schema_string As New DataTable

        dt_of_schema_string = Me.consulta_datatable(1, "SELECT COLUMN_NAME, DATA_TYPE FROM information_schema.COLUMNS WHERE TABLE_SCHEMA='intranet' and TABLE_NAME = '" & tabla & "'")

        Dim salida As String = ""

        For Each row As DataRow In dt_of_schema_string.Rows
            If Not (row("COLUMN_NAME") = campo_id) Then
                salida = row("COLUMN_NAME") & ", " & salida
            End If
        Next
        salida = salida.Substring(0, salida.Length - 2)
        Return salida
    End Function

    ''' <summary>
    ''' Reads only rows with f_eliminar NULL. Values pass through ToString, so a NULL becomes "",
    ''' which convertir_dato turns into Null; an old NULL and a new empty value therefore compare as
    ''' unchanged.
    ''' </summary>
    Public Function valores_before_update(tabla As String, campo_id As String, id As Integer) As Hashtable

        Dim valores_ As New Hashtable
        Dim valores_sql As New DataTable
        valores_sql = consulta_datatable(1, "SELECT * FROM " & tabla & " WHERE f_eliminar IS NULL AND " & campo_id & " = " & id)

        For Each column As DataColumn In valores_sql.Columns
            ' Only Rows(0) is read; an empty result throws here.
            valores_.Add(column.ColumnName, valores_sql.Rows(0)(column).ToString)
        Next

        Return valores_
    End Function

    ''' <summary>
    ''' Takes only the first row of dt, ignores any further rows and throws when dt has none. DBNull
    ''' becomes "" and later Null.
    ''' </summary>
    Public Function valores_news(dt As DataTable) As Hashtable
        Dim valores_ As New Hashtable
        For Each column As DataColumn In dt.Columns
            valores_.Add(column.ColumnName, dt.Rows(0)(column).ToString)
        Next

        Return valores_
    End Function

    ''' <summary>
    ''' For each new value it looks up the column type in dts and stores campo, type, new and
    ''' cambio. A column of vn that is missing from dts still adds an empty Hashtable to the list.
    ''' In update mode, a column missing from vbu gets no cambio key. Hashtable order is not
    ''' defined, so the field order in the SQL does not follow dt's column order.
    ''' </summary>
    Function valores_after(dts As Hashtable, vbu As Hashtable, vn As Hashtable, insert_update As String) As List(Of Hashtable)
        'Diferencias
        Dim dif As New List(Of Hashtable)
        Dim tipo As String = Nothing
        Dim new_ As String = Nothing
        Dim campo As String = Nothing
        For Each valor_new As DictionaryEntry In vn

            Dim difi As New Hashtable
            campo = valor_new.Key

            For Each row_dts As DictionaryEntry In dts
                If row_dts.Key = campo Then
                    tipo = row_dts.Value
                    new_ = convertir_dato(valor_new.Value, tipo)
                    difi.Add("campo", row_dts.Key)
                    difi.Add("type", tipo)
                    difi.Add("new", new_)

                    If insert_update = "update" Then
                        For Each row_vbu As DictionaryEntry In vbu
                            If row_vbu.Key = campo Then

                                ' Both sides are compared after conversion, so for a decimal
                                ' column an old "3,50" and a new "3.50" both become 3.50 and count
                                ' as unchanged.
                                If convertir_dato(row_vbu.Value, tipo) = new_ Then
                                    difi.Add("cambio", "False")
                                Else
                                    difi.Add("cambio", "True")
                                End If
                                Exit For
                            End If
                        Next
                    Else
                        ' In insert mode every field found in the schema counts as changed.
                        difi.Add("cambio", "True")
                    End If
                    Exit For
                End If
            Next

            dif.Add(difi)
        Next

        Return dif
    End Function

    ''' <summary>
    ''' Turns text into a SQL literal for the given MySQL type. Empty text becomes Null. Numeric
    ''' types stay unquoted, and text, binary, enum and float values are quoted, so O'Neil as
    ''' varchar becomes 'O''Neil'. Types not listed, such as tinyint, fall through unquoted.
    ''' </summary>
    Function convertir_dato(valor As String, tipo_dato As String) As String
        If valor = "" Then
            valor = "Null"
        Else
            ' Escaping runs before the Select Case, so it also applies to numeric and date text,
            ' and CDate receives the escaped string.
            valor = valor.Replace("\", "\\").Replace("'", "''")
            Select Case tipo_dato
                Case "int"
                    valor = valor
                Case "bigint"
                    valor = valor
                Case "bit"
                    valor = valor
                Case "binary"
                    valor = "'" & valor & "'"
                Case "longblob"
                    valor = "'" & valor & "'"
                Case "decimal"
                    ' Turns a comma decimal into a point, so "12,5" becomes 12.5.
                    valor = valor.Replace(",", ".")
                Case "double"
                    valor = valor.Replace(",", ".")
                Case "enum"
                    valor = "'" & valor & "'"
                Case "float"
                    valor = "'" & valor & "'"
                Case "varchar"
                    valor = "'" & valor & "'"
                Case "char"
                    valor = "'" & valor & "'"
                Case "longtext"
                    valor = "'" & valor & "'"
                Case "text"
                    valor = "'" & valor & "'"
                Case "blob"
                    valor = "'" & valor & "'"
                Case "timestamp"
                    ' CDate parses with the current culture, and text it cannot read throws
                    ' InvalidCastException. The date and time types are rewritten in MySQL's
                    ' yyyy-MM-dd HH:mm:ss layout.
                    valor = "'" & CDate(valor).ToString("yyyy-MM-dd HH:mm:ss") & "'"
                Case "time"
                    valor = "'" & CDate(valor).ToString("HH:mm:ss") & "'"
                Case "date"
                    valor = "'" & CDate(valor).ToString("yyyy-MM-dd") & "'"
                Case "datetime"
                    valor = "'" & CDate(valor).ToString("yyyy-MM-dd HH:mm:ss") & "'"
            End Select

        End If

        Return (valor)
    End Function

    ''' <summary>
    ''' Returns query text without running it. The query lists distinct CIF and company name of
    ''' documents in Processing that have an empty description and no workflow state, excluding one
    ''' company name, sorted by name.
    ''' </summary>
    Public Function consulta_proveedores_matching_bills() As String
        Dim consulta As String = "WITH cu as (SELECT
cu.CUSTOM$VARCHAR02P,
cu.ID_GENERAL_INDEX
FROM
lanrato.CUSTOM AS cu 
WHERE cu.CUSTOM$VARCHAR02P IS NOT NULL)
SELECT DISTINCT
gi.PARTIES$TITULARVATID as CIF,
gi.PARTIES$TITULARNAME as `Razón Social`
FROM
lanrato.GENERAL_INDEX AS gi
LEFT JOIN cu ON cu.ID_GENERAL_INDEX=gi.ID_GENERAL_INDEX
WHERE
gi.ACCOUNTING$ACCOUNTINGSTATUS = 'Processing' 
AND gi.ACCOUNTING$DOCUMENTDESCRIPTION = '' 
AND gi.WORKFLOW$WFDOCUMENTSTATE IS NULL 
AND gi.ACCOUNTING$COMPANYNAME <> 'EMPRESA EJEMPLO DEMO' 
ORDER BY
gi.PARTIES$TITULARNAME ASC;"

        Return (consulta)
    End Function

    ''' <summary>
    ''' Uses the same filters as the supplier list, limited to one CIF, with one row per document
    ''' sorted by document reference descending. Nothing becomes "", and backslashes and quotes are
    ''' doubled so the value stays inside its quoted literal.
    ''' </summary>
    Public Function consulta_facturas_lanrato_matching_bills(cif As String) As String
        cif = If(cif, "").Replace("\", "\\").Replace("'", "''")
        Dim consulta As String = "WITH cu as (SELECT
cu.CUSTOM$VARCHAR02P,
cu.ID_GENERAL_INDEX
FROM
lanrato.CUSTOM AS cu 
WHERE cu.CUSTOM$VARCHAR02P IS NOT NULL)
SELECT
gi.ACCOUNTING$DOCUMENTREFNUMBER as Documento,
gi.INVOICEHEADER$INVOICENUMBER as `Numero Factura`,
gi.INVOICEHEADER$INVOICEDATE as `Fecha Factura`,
gi.INVOICETOTALS$IMPORTENETO as `Base Imponible`,
gi.INVOICETOTALS$INVOICETOTAL as `Total Factura`,
gi.PARTIES$TITULARVATID as Cif,
gi.PARTIES$TITULARNAME as `Razón Social`,
gi.ID_DOC,
gi.ID_GENERAL_INDEX
FROM
lanrato.GENERAL_INDEX AS gi
LEFT JOIN cu ON cu.ID_GENERAL_INDEX=gi.ID_GENERAL_INDEX
WHERE
gi.ACCOUNTING$ACCOUNTINGSTATUS = 'Processing' 
AND gi.PARTIES$TITULARVATID = '" & cif & "' 
AND gi.ACCOUNTING$DOCUMENTDESCRIPTION = '' 
AND gi.WORKFLOW$WFDOCUMENTSTATE IS NULL 
AND gi.ACCOUNTING$COMPANYNAME <> 'EMPRESA EJEMPLO DEMO' 
ORDER BY
gi.ACCOUNTING$DOCUMENTREFNUMBER DESC;"

        Return (consulta)
    End Function

    ''' <summary>
    ''' filtro 0 gives unmatched order lines (Estado=0) for the CIF, with a per-order total from
    ''' window w1. Any other filtro gives delivery-note lines not yet invoiced, with totals per note
    ''' (w) and per order (w1). filtro_ano is inserted as raw SQL right after the year column, so it
    ''' must hold both the operator and the value.
    ''' </summary>
    Public Function consulta_pedidos_y_albaranes_sin_casar_matching_bills(filtro_ano As String, cif As String, filtro As Integer) As String
        Dim consulta As String
        cif = If(cif, "").Replace("\", "\\").Replace("'", "''")

        If filtro = 0 Then
            consulta = "WITH cpp as (SELECT DISTINCT
cpp.NumeroPedido,
cpp.CifDni,
cpp.Estado,
cpp.ObservacionesPedido
FROM murano.murano_CabeceraPedidoProveedor as cpp
WHERE cpp.Estado=0 and cpp.CifDni IN ('" & cif & "') AND cpp.CodigoEmpresa =1001 AND cpp.EjercicioPedido  " & filtro_ano & " 
ORDER BY cpp.NumeroPedido ASC 
),
lpp as (SELECT 
lpp.NumeroPedido,
lpp.Orden,
lpp.CodigoProyecto,
lpp.SeriePedido,
lpp.FechaRegistro,
lpp.BaseImponible,
lpp.EjercicioPedido
FROM murano.murano_LineasPedidoProveedor as lpp
WHERE lpp.NumeroPedido IN (SELECT cpp.NumeroPedido FROM murano.murano_CabeceraPedidoProveedor as cpp
WHERE cpp.Estado=0 and cpp.CifDni IN ('" & cif & "') AND cpp.CodigoEmpresa =1001 AND cpp.EjercicioPedido  " & filtro_ano & " )
)
SELECT DISTINCT
-- cpp.CifDni, 
cpp.NumeroPedido, 
lpp.Orden,
lpp.CodigoProyecto,
-- lpp.SeriePedido,
lpp.EjercicioPedido,
lpp.FechaRegistro,
ROUND(lpp.BaseImponible, 2) as BaseImponible,
SUM(ROUND(lpp.BaseImponible, 2)) over w1 as total_pedido,
a.nombre_asunto,
cpp.ObservacionesPedido
FROM lpp
LEFT JOIN cpp on cpp.NumeroPedido=lpp.NumeroPedido 
LEFT JOIN asuntos_odoo as a on a.cod_asunto=lpp.CodigoProyecto 
window w1 as (PARTITION BY lpp.NumeroPedido)
ORDER BY cpp.CifDni, lpp.NumeroPedido, lpp.orden;"
        Else
            consulta = "SET @cif= '" & cif & "';
WITH cap as (SELECT 
cap.NumeroPedido,
cap.NumeroAlbaran,
cap.StatusContabilizado,
cap.SuAlbaranNo,
cap.CodigoEmpresa,
cap.SerieAlbaran,
cap.SeriePedido,
cap.IdAlbaranPro,
cap.EjercicioAlbaran, 
cap.CifDni,
cap.CP_FacturaProformaPendiente,
cap.ObservacionesFactura
FROM murano.murano_CabeceraAlbaranProveedor as cap
WHERE cap.StatusFacturado = 0 And cap.EjercicioAlbaran " & filtro_ano & " And cap.CodigoEmpresa = 1001 AND cap.CifDni = @cif
),
lap as (SELECT 
lap.NumeroPedido,
lap.NumeroAlbaran,
lap.BaseImponible,
lap.CodigoProyecto,
lap.SerieAlbaran,
lap.SeriePedido,
lap.orden
FROM murano.murano_LineasAlbaranProveedor as lap
WHERE lap.NumeroPedido IN (SELECT DISTINCT cap.NumeroPedido FROM murano.murano_CabeceraAlbaranProveedor as cap WHERE cap.StatusFacturado = 0 And cap.EjercicioAlbaran " & filtro_ano & " And cap.CodigoEmpresa = 1001) 
AND lap.NumeroAlbaran IN (SELECT DISTINCT cap.NumeroAlbaran FROM murano.murano_CabeceraAlbaranProveedor as cap WHERE cap.StatusFacturado = 0 And cap.EjercicioAlbaran " & filtro_ano & " And cap.CodigoEmpresa = 1001 AND cap.CifDni = @cif)
)
/*,
cpp as (SELECT DISTINCT
cpp.NumeroPedido,
cpp.CifDni,
cpp.Estado
FROM murano.murano_CabeceraPedidoProveedor as cpp
WHERE cpp.CifDni IN ('" & cif & "') AND cpp.CodigoEmpresa =1001 AND cpp.EjercicioPedido " & filtro_ano & " 
 AND cpp.NumeroPedido IN (SELECT DISTINCT cap.NumeroPedido FROM murano.murano_CabeceraAlbaranProveedor as cap 
WHERE cap.StatusFacturado = 0 And cap.EjercicioAlbaran " & filtro_ano & " And cap.CodigoEmpresa = 1001  and cap.CifDni IN  ('" & cif & "'))
ORDER BY cpp.NumeroPedido ASC 
)*/
SELECT 
-- cpp.CifDni, 
lap.NumeroPedido, 
cap.NumeroAlbaran,
lap.orden, 
lap.CodigoProyecto, 
ROUND(lap.BaseImponible, 2) as BaseImponible, 
cap.SuAlbaranNo,
SUM(ROUND(lap.BaseImponible, 2)) over w as total_albaran,
cap.CP_FacturaProformaPendiente as ProformaPdt,
cap.ObservacionesFactura as ObsFra,
SUM(ROUND(lap.BaseImponible, 2)) over w1 as total_pedido,
cap.EjercicioAlbaran, 
cap.IdAlbaranPro
FROM lap
LEFT JOIN cap on cap.NumeroPedido=lap.NumeroPedido AND cap.NumeroAlbaran=lap.NumeroAlbaran
-- LEFT JOIN lap on lap.NumeroPedido=cpp.NumeroPedido AND lap.NumeroAlbaran=cap.NumeroAlbaran 
window w as (PARTITION BY cap.NumeroAlbaran), w1 as (PARTITION BY cap.NumeroPedido)
ORDER BY cap.CifDni, cap.NumeroPedido, cap.NumeroAlbaran, lap.orden;"
        End If

        Return (consulta)
    End Function

    ''' <summary>
    ''' wf = 2 counts invoices only for the workflow named 'Aprobacion Automatica'; any other value
    ''' counts every other named workflow. Both forms skip rows with no workflow GUID.
    ''' </summary>
    Public Function consulta_workflow_individuales(wf As Integer) As String
        Dim sql_where As String = "  WHERE WORKFLOWSTAGE$WFGUID IS NOT NULL AND nombre_workflow <> 'Aprobacion Automatica' "
        If wf = 2 Then
            sql_where = " WHERE WORKFLOWSTAGE$WFGUID IS NOT NULL AND nombre_workflow = 'Aprobacion Automatica'"
        End If

        Dim consulta As String = "SELECT DISTINCT nombre_workflow, count(WORKFLOWSTAGE$WFGUID) as num_facturas
 , WORKFLOWSTAGE$WFGUID as guid_wf 
 FROM lanrato.vw_FacturasPendientesAprobarPorDpto_Facturacion
 " & sql_where & "
 group by nombre_workflow
 ORDER BY nombre_workflow ASC;"

        Return (consulta)
    End Function

    Public Function consulta_facturas_lanrato_workflow(guid_wf As String) As String
        ' Nothing becomes "", and the value is trimmed and its single quotes doubled before it
        ' goes into the quoted literal.
        Dim guid_clean As String = (If(guid_wf, "")).Trim().Replace("'", "''")
        Dim consulta As String = "SELECT * FROM lanrato.vw_FacturasPendientesAprobarPorDpto_Facturacion WHERE WORKFLOWSTAGE$WFGUID = '" & guid_clean & "' ORDER BY REF ASC;"

        Return (consulta)
    End Function

    ''' <summary>
    ''' Query text for the distinct non-NULL signers, sorted alphabetically.
    ''' </summary>
    Public Function consulta_usuarios_solvirel() As String
        Dim consulta As String = "SELECT DISTINCT c.WFSigner
            FROM lanrato.vw_FacturasPendientesAprobarCompradores c
            WHERE c.WFSigner IS NOT NULL ORDER BY c.WFSigner ASC;"

        Return (consulta)
    End Function

    Public Function consulta_facturas_pendientes_usuarios_solvirel(todos As Boolean, email As String) As String
        Dim consulta As String
        consulta = "SELECT c.*
FROM lanrato.vw_FacturasPendientesAprobarCompradores c WHERE c.WFDocumentState = 'Pendiente'"

        If todos = True Then
            consulta = consulta & " AND c.WFSigner IS NOT NULL;"
        Else
            consulta = consulta & " AND c.WFSigner = '" & If(email, "").Replace("\", "\\").Replace("'", "''") & "';"
        End If

        Return (consulta)


    End Function


End Class
