Imports System.IO
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports MySqlConnector
''' <summary>
''' Groups the program's shared helpers: database access through short-lived Conexion objects,
''' building INSERT and UPDATE text from the first row of a DataTable, factories for WinForms
''' controls, and mail sending. The two fields are set once in the constructor, and the methods read
''' _auth_id when they stamp log and soft-delete rows.
''' </summary>
Public Class Funciones
    ''' <summary>
    ''' Concatenated unquoted into SQL as the e_crear and e_eliminar value, so it must hold text
    ''' that MySQL accepts as a literal, such as a number, or those statements fail.
    ''' </summary>
    Public _auth_id As String
    ''' <summary>
    ''' Stored here and handed on to the second Funciones built in datos_cuenta_mail; nothing else
    ''' in this class reads it.
    ''' </summary>
    Public _permisos As ArrayList

    Public Sub New(permisos As ArrayList, _auth_id As String)
        _permisos = permisos
        Me._auth_id = _auth_id
    End Sub
    ''' <summary>
    ''' Creates the folder only when it is missing, then returns the path with a trailing backslash
    ''' so a file name can be appended directly, e.g. "C:\x" becomes "C:\x\".
    ''' </summary>
    Private Function crear_directorio(ruta As String) As String
        If IO.Directory.Exists(ruta) = False Then
            IO.Directory.CreateDirectory(ruta)
        End If
        Return ruta + "\"
    End Function

    ''' <summary>
    ''' Every call opens its own connection. The Finally closes it even when Fill throws, and the
    ''' exception still reaches the caller. A failure while opening happens before the Try and
    ''' propagates directly.
    ''' </summary>
    Public Function consulta_datatable(sql As String) As DataTable
        Dim data As New DataTable()
        Dim conect As New Conexion(1)
        If conect.isOpen() = False Then
            conect.abrirConexion()
        End If
        Dim da As MySqlDataAdapter = New MySqlDataAdapter(sql, conect.conexion)
        Try
            da.Fill(data)
        Finally
            conect.cerrarConexion()
        End Try

        Return data
    End Function
    ''' <summary>
    ''' Returns the value of column campo from the last row read whose value is not DB null, or ""
    ''' when there are no rows or every value is null. For rows 3, NULL, 5 the result is "5".
    ''' Assigning the Object cell to the String variable relies on implicit late conversion.
    ''' </summary>
    Public Function consulta_string(sql As String, campo As String) As String
        Dim strg = ""
        Dim conect As New Conexion(1)
        If conect.isOpen() = False Then
            conect.abrirConexion()
        End If
        Dim dataR As MySqlDataReader
        ' If the query itself fails, the connection is closed before the exception is rethrown, so
        ' the caller sees the original error.
        Try
            dataR = conect.consulta(sql)
        Catch
            conect.cerrarConexion()
            Throw
        End Try
        If dataR.HasRows = False Then
            dataR.Close()
        Else
            While dataR.Read
                If IsDBNull(dataR(campo)) = False Then
                    strg = dataR(campo)
                End If
            End While
            dataR.Close()
        End If
        conect.cerrarConexion()

        Return strg
    End Function

    ''' <summary>
    ''' Returns the generated key of the insert: the SELECT is appended so that it runs on the same
    ''' connection, and MySQL keeps LAST_INSERT_ID per connection. The value is read from the column
    ''' named after the expression text.
    ''' </summary>
    Public Function ejecutar_insert(sql As String) As Integer
        Dim conect As New Conexion(1)
        If conect.isOpen() = False Then
            conect.abrirConexion()
        End If
        sql += "; SELECT LAST_INSERT_ID()"
        Dim dataR As MySqlDataReader
        Try
            dataR = conect.consulta(sql)
        Catch
            conect.cerrarConexion()
            Throw
        End Try
        Dim id As Integer
        ' No rows gives -1. If rows exist but the value is null, id keeps its default of 0. A
        ' BIGINT key is converted to Integer on assignment and overflows above Integer.MaxValue.
        If dataR.HasRows = False Then
            dataR.Close()
            id = -1
        Else
            While dataR.Read
                If IsDBNull(dataR("LAST_INSERT_ID()")) = False Then
                    id = dataR("LAST_INSERT_ID()")
                End If
            End While
            dataR.Close()
        End If
        conect.cerrarConexion()
        Return id
    End Function
    ''' <summary>
    ''' Returns 1 whenever no exception is raised, whatever number of rows the statement affected.
    ''' On an error the Finally closes the connection and the exception propagates.
    ''' </summary>
    Public Function ejecutar_update(sql As String) As Integer
        Dim conect As New Conexion(1)
        If conect.isOpen() = False Then
            conect.abrirConexion()
        End If
        Try
            conect.manipuladorDatos(sql)
        Finally
            conect.cerrarConexion()
        End Try

        Return 1
    End Function
    ''' <summary>
    ''' Inserts the first row of dt into tabla. The table's column types come from
    ''' information_schema, each dt value is turned into an SQL literal, and the id from
    ''' ejecutar_insert is returned. It returns 0 when no dt column matches a table column, and also
    ''' after a logged failure.
    ''' </summary>
    Public Function insert_tabla(dt As DataTable, tabla As String) As Integer
        Dim datatype_schema As New Hashtable
        Dim valores_antes As New Hashtable
        Dim valores_news As New Hashtable
        Dim valores_after As New List(Of Hashtable)
        datatype_schema = data_type_schema(tabla)
        valores_news = Me.valores_news(dt)

        valores_after = Me.valores_after(datatype_schema, valores_antes, valores_news, "insert")

        Dim sql As String = Nothing
        Dim campos As String = Nothing
        Dim new_values As String = Nothing
        Dim hay_cambio As Boolean = False
        ' In "insert" mode valores_after marks every matched column as changed, so this scan only
        ' finds nothing when no dt column exists in the table.
        For i = 0 To valores_after.Count - 1
            Dim field As New Hashtable
            For Each pair_field As DictionaryEntry In valores_after(i)
                If pair_field.Key = "cambio" AndAlso pair_field.Value = "True" Then
                    hay_cambio = True
                End If
            Next
        Next
        If hay_cambio = True Then
            For i = 0 To valores_after.Count - 1
                Dim field As New Hashtable
                field = valores_after(i)
                Dim campo As String = Nothing
                Dim new_ As String = Nothing
                For Each pair_field As DictionaryEntry In field
                    If pair_field.Key = "campo" Then
                        campo = pair_field.Value
                    ElseIf pair_field.Key = "new" Then
                        new_ = pair_field.Value
                    End If
                Next

                ' Both lists are built by prepending in the same loop, so column i and value i
                ' stay aligned even though the order is reversed. With a=1 and b='x' the loop
                ' gives "b, a, " and "'x', 1, ", and the Substring calls below drop the trailing
                ' ", ".
                campos = campo + ", " + campos
                new_values = new_ + ", " + new_values
            Next
            campos = campos.Substring(0, campos.Length - 2)
            new_values = new_values.Substring(0, new_values.Length - 2)
            ' On failure the user sees a message box and a cptcn_log row records the statement and
            ' the error text. Single quotes in both are swapped for double quotes before escaping.
            ' The log insert is outside any Try, so a failure there propagates.
            Try

                sql = "INSERT INTO " + tabla + " (" + campos + ") VALUES (" + new_values + ")"
                Return ejecutar_insert(sql)

            Catch ex As Exception
                MsgBox("Excepcion: " + ex.Message)
                ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" + escapar_sql(sql.Replace("'", """")) + "', '" + escapar_sql(ex.Message.Replace("'", """")) + "', " + _auth_id + ", Now())")
            End Try
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Updates the live row whose campo_id equals id. It compares each converted new value with the
    ''' converted stored value, and issues the UPDATE only when at least one differs. Returns id on
    ''' success and 0 when nothing changed or the statement failed.
    ''' </summary>
    Public Function update_tabla(dt As DataTable, tabla As String, campo_id As String, id As Integer) As Integer
        Dim datatype_schema As New Hashtable
        Dim valores_antes As New Hashtable
        Dim valores_news As New Hashtable
        Dim valores_after As New List(Of Hashtable)
        datatype_schema = data_type_schema(tabla)
        valores_antes = valores_before_update(tabla, campo_id, id)
        valores_news = Me.valores_news(dt)

        valores_after = Me.valores_after(datatype_schema, valores_antes, valores_news, "update")

        Dim sql As String = Nothing
        Dim set_campo_valor As String = Nothing
        Dim campo_valor As String = Nothing
        Dim hay_cambio As Boolean = False


        For i = 0 To valores_after.Count - 1
            Dim field As New Hashtable
            For Each pair_field As DictionaryEntry In valores_after(i)
                If pair_field.Key = "cambio" AndAlso pair_field.Value = "True" Then
                    hay_cambio = True
                End If
            Next
        Next
        ' The SET clause lists every matched column, changed or not. The change check only decides
        ' whether any statement is sent at all.
        If hay_cambio = True Then
            For i = 0 To valores_after.Count - 1
                Dim field As New Hashtable
                field = valores_after(i)
                Dim campo As String = Nothing
                Dim new_ As String = Nothing
                For Each pair_field As DictionaryEntry In field
                    If pair_field.Key = "campo" Then
                        campo = pair_field.Value
                    ElseIf pair_field.Key = "new" Then
                        new_ = pair_field.Value
                    End If
                Next
                ' For campo "importe" and new_ "12.5" this adds "importe = 12.5, "; the last ", "
                ' is cut after the loop.
                campo_valor = campo + " = " + new_ + ", "
                set_campo_valor += campo_valor
            Next

            set_campo_valor = set_campo_valor.Substring(0, set_campo_valor.Length - 2)
            Try
                sql = "UPDATE " + tabla + " SET " + set_campo_valor + " WHERE " + campo_id + " = " + CStr(id)
                ejecutar_update(sql)
                Return id
            Catch ex As Exception
                MsgBox("Excepcion: " + ex.Message)
                ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" + escapar_sql(sql.Replace("'", """")) + "', '" + escapar_sql(ex.Message.Replace("'", """")) + "', " + _auth_id + ", Now())")
            End Try
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Keeps a history copy before changing a row. It first clones the current row into a new row,
    ''' then stamps that clone with f_eliminar and e_eliminar, and finally updates the original row
    ''' in place. The original id therefore keeps the current data, and the clone holds the values
    ''' from before the change.
    ''' </summary>
    Public Function update_insert_select_tabla(dt As DataTable, tabla As String, campo_id As String, id As Integer) As Integer
        Dim datatype_schema As New Hashtable
        Dim valores_antes As New Hashtable
        Dim valores_news As New Hashtable
        Dim valores_after As New List(Of Hashtable)
        datatype_schema = data_type_schema(tabla)
        valores_antes = valores_before_update(tabla, campo_id, id)
        valores_news = Me.valores_news(dt)

        valores_after = Me.valores_after(datatype_schema, valores_antes, valores_news, "update")

        Dim sql As String = Nothing
        Dim set_campo_valor As String = Nothing
        Dim campo_valor As String = Nothing
        Dim hay_cambio As Boolean = False


        For i = 0 To valores_after.Count - 1
            Dim field As New Hashtable
            For Each pair_field As DictionaryEntry In valores_after(i)
                If pair_field.Key = "cambio" AndAlso pair_field.Value = "True" Then
                    hay_cambio = True
                    ' Exit For only leaves the inner loop over one field's entries; the outer loop
                    ' still visits every field, so the result matches the other two methods.
                    Exit For
                End If
            Next
        Next
        If hay_cambio = True Then
            For i = 0 To valores_after.Count - 1
                Dim field As New Hashtable
                field = valores_after(i)
                Dim campo As String = Nothing
                Dim new_ As String = Nothing
                For Each pair_field As DictionaryEntry In field
                    If pair_field.Key = "campo" Then
                        campo = pair_field.Value
                    ElseIf pair_field.Key = "new" Then
                        new_ = pair_field.Value
                    End If
                Next
                campo_valor = campo + " = " + new_ + ", "
                set_campo_valor += campo_valor
            Next

            set_campo_valor = set_campo_valor.Substring(0, set_campo_valor.Length - 2)
            Try
                ' The key column is left out of both the column list and the SELECT list, so the
                ' clone receives whatever key the table generates, which ejecutar_insert reads
                ' back.
                Dim string_campos_schema As String = Me.string_campos_schema(tabla, campo_id)
                ' Order matters: the copy must be taken before the UPDATE below, or it would hold
                ' the new values instead of the old ones.
                sql = "INSERT INTO " + tabla + " (" + string_campos_schema + ") SELECT " + string_campos_schema + " FROM " + tabla + " WHERE " + campo_id + " = " + CStr(id)
                Dim id_hijo As Integer = ejecutar_insert(sql)
                ' Each statement runs on its own connection with no shared transaction, so if a
                ' later step fails, the earlier ones stay applied.
                sql = "UPDATE " + tabla + " SET f_eliminar = Now(), e_eliminar = " + _auth_id + " WHERE " + campo_id + " = " + CStr(id_hijo)
                ejecutar_update(sql)
                sql = "UPDATE " + tabla + " SET " + set_campo_valor + " WHERE " + campo_id + " = " + CStr(id)
                ejecutar_update(sql)
                Return id
            Catch ex As Exception
                MsgBox("Excepcion: " + ex.Message)
                ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('" + escapar_sql(sql.Replace("'", """")) + "', '" + escapar_sql(ex.Message.Replace("'", """")) + "', " + _auth_id + ", Now())")
                Return 0
            End Try
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Maps each column name to its DATA_TYPE for schema 'intranet'. DATA_TYPE is the bare type
    ''' name without length, such as varchar, which is what the Select Case in convertir_dato
    ''' matches. An unknown table yields an empty Hashtable, so valores_after matches no column.
    ''' </summary>
    Public Function data_type_schema(tabla As String) As Hashtable
        Dim dt As New DataTable()
        dt = consulta_datatable("SELECT COLUMN_NAME, DATA_TYPE FROM information_schema.COLUMNS WHERE TABLE_SCHEMA='intranet' and TABLE_NAME = '" + escapar_sql(tabla) + "'")
        Dim htable As New Hashtable
        For Each dr As DataRow In dt.Rows
            htable.Add(dr("COLUMN_NAME"), dr("DATA_TYPE"))
        Next
        Return htable
    End Function

    ''' <summary>
    ''' Returns a comma list of every column except campo_id. Names are prepended, so the order is
    ''' reversed, but the same string is used for both the INSERT and the SELECT lists, so they
    ''' align. If no other column is found, the string stays "" and Substring throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function string_campos_schema(tabla As String, campo_id As String) As String
        Dim dt As New DataTable()
        dt = consulta_datatable("SELECT COLUMN_NAME, DATA_TYPE FROM information_schema.COLUMNS WHERE TABLE_SCHEMA='intranet' and TABLE_NAME = '" + escapar_sql(tabla) + "'")
        Dim campos As String = ""
        For Each dr As DataRow In dt.Rows
            If Not dr("COLUMN_NAME") = campo_id Then
                campos = dr("COLUMN_NAME") & ", " & campos
            End If
        Next
        campos = campos.Substring(0, campos.Length - 2)

        Return campos
    End Function

    ''' <summary>
    ''' Reads only the row that is not soft-deleted, and maps each column to its ToString text. DB
    ''' null becomes "", which convertir_dato later turns into Null. When no live row exists,
    ''' Rows(0) throws.
    ''' </summary>
    Public Function valores_before_update(tabla As String, campo_id As String, id As Integer) As Hashtable
        Dim valores As New Hashtable
        Dim dt As New DataTable()
        dt = consulta_datatable("SELECT * FROM " + tabla + " WHERE f_eliminar IS NULL AND " + campo_id + " = " + CStr(id))
        For Each column As DataColumn In dt.Columns

            valores.Add(column.ColumnName, dt.Rows(0).Item(column).ToString)

        Next

        Return valores
    End Function


    ''' <summary>
    ''' Only the first row of dt is used; further rows are ignored, and an empty table throws. DB
    ''' null values become "".
    ''' </summary>
    Public Function valores_news(dt As DataTable) As Hashtable
        Dim valores_nuevos As New Hashtable
        For Each dc As DataColumn In dt.Columns
            valores_nuevos.Add(dc.ColumnName, dt.Rows(0).Item(dc).ToString)
        Next
        Return valores_nuevos
    End Function

    ''' <summary>
    ''' Builds one Hashtable per vn column, with keys campo, type, new and cambio, where new is the
    ''' SQL literal. Old and new values are compared after conversion, so "12,5" and "12.5" in a
    ''' decimal column both become 12.5 and count as unchanged. A vn column with no schema match
    ''' still adds an empty Hashtable.
    ''' </summary>
    Public Function valores_after(dts As Hashtable, vbu As Hashtable, vn As Hashtable, insert_update As String) As List(Of Hashtable)
        Dim listHash As New List(Of Hashtable)
        Dim tipo_dato As String = Nothing
        Dim nuevo As String = Nothing
        Dim campo_tabla As String = Nothing

        For Each pair_vn As DictionaryEntry In vn
            Dim h_new As New Hashtable
            campo_tabla = pair_vn.Key
            For Each pair_dts As DictionaryEntry In dts
                If pair_dts.Key = campo_tabla Then
                    tipo_dato = pair_dts.Value
                    nuevo = convertir_dato(pair_vn.Value, tipo_dato)
                    h_new.Add("campo", pair_dts.Key)
                    h_new.Add("type", tipo_dato)
                    h_new.Add("new", nuevo)
                    ' If the column is absent from vbu, no "cambio" key is added at all, and
                    ' callers, which only look for "True", treat the column as unchanged.
                    If insert_update = "update" Then
                        For Each pair_vbu As DictionaryEntry In vbu
                            If pair_vbu.Key = campo_tabla Then
                                If convertir_dato(pair_vbu.Value, tipo_dato) = nuevo Then
                                    h_new.Add("cambio", "False")
                                    Exit For
                                Else
                                    h_new.Add("cambio", "True")
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        h_new.Add("cambio", "True")
                    End If
                    Exit For
                End If
            Next
            listHash.Add(h_new)
        Next
        Return listHash
    End Function


    ''' <summary>
    ''' Turns a value into the SQL literal text for its MySQL type. Integer types and bit stay
    ''' unquoted; decimal and double switch a comma to a point, so "12,5" becomes 12.5; text-like
    ''' types and float are quoted. Date types are reparsed with CDate and reformatted in the ISO
    ''' layout, which throws InvalidCastException on unparsable text. Types not listed are returned
    ''' escaped but unquoted.
    ''' </summary>
    Public Function convertir_dato(valor As String, tipo_dato As String) As String
        ' Empty text becomes the unquoted keyword Null, so the column is set to SQL NULL. Because
        ' DB null also arrives as "", null and an empty string cannot be told apart here.
        If valor = "" Then
            valor = "Null"
            Return valor
        End If
        valor = escapar_sql(valor)
        Select Case tipo_dato
            'es de tipo numerico
            Case "int"
                Return valor
            Case "bigint"
                Return valor
            Case "bit"
                Return valor

                'caracteres
            Case "binary"
                Return "'" + valor + "'"
            Case "longblob"
                Return "'" + valor + "'"
            Case "decimal"
                Return valor.Replace(",", ".")
            Case "double"
                Return valor.Replace(",", ".")
            Case "enum"
                Return "'" + valor + "'"
            Case "float"
                Return "'" + valor + "'"
            Case "varchar"
                Return "'" + valor + "'"
            Case "char"
                Return "'" + valor + "'"
            Case "longtext"
                Return "'" + valor + "'"
            Case "text"
                Return "'" + valor + "'"
            Case "blob"
                Return "'" + valor + "'"
            Case "timestamp"
                Return "'" + CDate(valor).ToString("yyyy-MM-dd HH:mm:ss") + "'"
            Case "time"
                Return "'" + CDate(valor).ToString("HH:mm:ss") + "'"
            Case "date"
                Return "'" + CDate(valor).ToString("yyyy-MM-dd") + "'"
            Case "datetime"
                Return "'" + CDate(valor).ToString("yyyy-MM-dd HH:mm:ss") + "'"
        End Select
        Return valor
    End Function

    ''' <summary>
    ''' Doubles backslashes and single quotes so the value can sit inside a quoted MySQL literal,
    ''' e.g. O'B\x becomes O''B\\x. A Nothing argument throws NullReferenceException.
    ''' </summary>
    Private Shared Function escapar_sql(valor As String) As String
        Return valor.Replace("\", "\\").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the MD5 of the file's bytes as 32 upper-case hex characters: BitConverter gives
    ''' pairs joined by hyphens, and Replace removes them. Both Using blocks dispose their objects
    ''' even though the Return is inside them.
    ''' </summary>
    Public Function CreateMD5Sum(ByVal MiArchivo As String) As String
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Using stream As FileStream = File.OpenRead(MiArchivo)
                Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", String.Empty)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' True when the lookup returns numeric text, meaning some row has this exact hash_file text
    ''' and a non-null id. No row or a null id gives "", which is not numeric.
    ''' </summary>
    Public Function existe_lanrato(hash As String) As Boolean
        Dim si_existe As Boolean = False
        Dim string_ = consulta_string("SELECT id_hash_file FROM lanrato_uids_email_hash_files WHERE hash_file = '" + escapar_sql(hash) + "'", "id_hash_file")
        If IsNumeric(string_) Then
            si_existe = True
        End If
        Return si_existe
    End Function

    ''' <summary>
    ''' Walks the control tree depth-first and returns every descendant of type T at any depth, with
    ''' each parent placed before its children. The container itself is not included.
    ''' </summary>
    Public Function ObtenerControles(Of T As Control)(ByVal contenedor As Control) As List(Of T)
        Dim controles As New List(Of T)
        For Each ctrl As Control In contenedor.Controls
            If TypeOf ctrl Is T Then controles.Add(CType(ctrl, T))
            controles.AddRange(ObtenerControles(Of T)(ctrl))
        Next
        Return controles
    End Function

    ''' <summary>
    ''' The extra Funciones instance carries the same permissions and user id. Because the password
    ''' filter sits in WHERE, a configuration with no password row still matches, since the joined
    ''' f_eliminar is NULL. LIMIT 1 returns at most one row.
    ''' </summary>
    Public Function datos_cuenta_mail(id_cuenta_mail As Integer) As DataTable
        Dim func As New Funciones(Me._permisos, Me._auth_id)
        Dim dt As New DataTable
        dt = func.consulta_datatable("SELECT 
u.cuenta_mail_solvirel,
u.ruta_destino_ficheros,
u.ruta_previsualizar,
p.password
FROM lanrato_configuracion as u
LEFT JOIN lanrato_password as p on p.id_cuenta_mail_solvirel=u.id_cuenta_mail_solvirel
WHERE u.f_eliminar IS NULL AND u.id_cuenta_mail_solvirel = " + CStr(id_cuenta_mail) + " AND p.f_eliminar IS NULL LIMIT 1;")
        Return dt
    End Function

    ''' <summary>
    ''' Clears any previous binding before assigning the new source, so old members don't conflict
    ''' with it. dt must contain columns "nombre" and "codigo". The function has no return type and
    ''' always returns Nothing.
    ''' </summary>
    Public Function cargar_combobox(cb As ComboBox, dt As DataTable)
        cb.DataSource = Nothing
        cb.ValueMember = Nothing
        cb.DisplayMember = Nothing
        cb.SelectedValue = Nothing
        cb.Text = Nothing

        cb.DataSource = dt
        cb.DisplayMember = "nombre"
        cb.ValueMember = "codigo"
        Return Nothing
    End Function

    ''' <summary>
    ''' Each non-empty filter parameter is overwritten with its own WHERE fragment, and empty ones
    ''' stay "", so plain concatenation skips them. Once one filter is set, and_where stays " AND "
    ''' for the rest. From "ana" plus file "pdf" give " WHERE  m.from_ LIKE '%ana%' AND
    ''' h.nombre_file LIKE '%pdf%'".
    ''' </summary>
    Public Function buscar_mail(from_ As String, f_mail As String, f_crear As String, nombre_file As String, accounting_documentrefnumber As String, mail_file As String) As DataTable

        Dim dt As New DataTable
        Dim and_where As String = ""
        Dim where As String = ""
        Dim buscar As Integer = 0

        If from_ <> "" Then
            If buscar <> 0 Then
                and_where = " AND "
            End If
            from_ = and_where + " m.from_ LIKE '%" + escapar_sql(from_) + "%'"
            buscar = 1
        End If
        If f_mail <> "" Then
            If buscar <> 0 Then
                and_where = " AND "
            End If
            f_mail = and_where + " m.f_mail = '" + escapar_sql(f_mail) + "'"
            buscar = 1
        End If
        If f_crear <> "" Then
            If buscar <> 0 Then
                and_where = " AND "
            End If
            f_crear = and_where + " m.f_crear = '" + escapar_sql(f_crear) + "'"
            buscar = 1
        End If
        If nombre_file <> "" Then
            If buscar <> 0 Then
                and_where = " AND "
            End If
            nombre_file = and_where + " h.nombre_file LIKE '%" + escapar_sql(nombre_file) + "%'"
            buscar = 1
        End If
        If accounting_documentrefnumber <> "" Then
            If buscar <> 0 Then
                and_where = " AND "
            End If
            accounting_documentrefnumber = and_where + " h.ACCOUNTING$DOCUMENTREFNUMBER LIKE '%" + escapar_sql(accounting_documentrefnumber) + "%'"
            buscar = 1
        End If
        If buscar <> 0 Then
            where = " WHERE "
        End If
        Dim consulta As String
        ' "M" returns each matching mail once. "F" returns the attached file rows together with
        ' their mail's cod_list_uid, and rows without a file are dropped by the NOT NULL
        ' conditions.
        If mail_file = "M" Then

            consulta = "SELECT DISTINCT m.* FROM lanrato_uids_email_descargados as m LEFT JOIN lanrato_uids_email_hash_files as h on h.id_list_uid=m.id_list_uid " + where + from_ + f_mail + f_crear + nombre_file + accounting_documentrefnumber + ";"

        ElseIf mail_file = "F" Then

            consulta = "SELECT h.*, m.cod_list_uid FROM lanrato_uids_email_descargados as m LEFT JOIN lanrato_uids_email_hash_files as h on h.id_list_uid=m.id_list_uid " + where + from_ + f_mail + f_crear + nombre_file + accounting_documentrefnumber + " AND h.id_list_uid IS NOT NULL HAVING id_hash_file IS NOT NULL;"

        End If

        dt = consulta_datatable(consulta)
        Return dt
    End Function

    ''' <summary>
    ''' Returns a grid that fills its parent, sizes columns to every cell, copies with header text,
    ''' and has no new-row placeholder, so RowCount equals the number of data rows.
    ''' </summary>
    Public Function crear_dtg(nombre As String) As DataGridView
        Dim dtg_buscador_mail As New DataGridView
        dtg_buscador_mail.Name = nombre
        dtg_buscador_mail.BorderStyle = BorderStyle.Fixed3D
        dtg_buscador_mail.CellBorderStyle = DataGridViewCellBorderStyle.Raised
        dtg_buscador_mail.Dock = DockStyle.Fill
        dtg_buscador_mail.AllowUserToResizeColumns = True
        dtg_buscador_mail.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        dtg_buscador_mail.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        dtg_buscador_mail.AllowUserToAddRows = False
        Return dtg_buscador_mail
    End Function

    ''' <summary>
    ''' Appends a checkbox column named nombre and sets it in every existing row: activado 1 gives
    ''' True, any other value gives False. Rows added afterwards get no value from this loop.
    ''' </summary>
    Public Function crear_dtg_checkcolum(dtg As DataGridView, nombre As String, activado As Integer) As DataGridView
        Dim chk_column As New DataGridViewCheckBoxColumn
        chk_column.TrueValue = True
        chk_column.FalseValue = False
        chk_column.HeaderText = nombre
        chk_column.Name = nombre
        dtg.Columns.Add(chk_column)
        For i = 0 To dtg.RowCount - 1
            Dim celda As DataGridViewCheckBoxCell = dtg.Rows(i).Cells(nombre)
            If activado = 1 Then
                celda.Value = chk_column.TrueValue
            Else
                celda.Value = chk_column.FalseValue
            End If
        Next
        Return dtg
    End Function

    ''' <summary>
    ''' Sets an existing column named nombre in every row; the column object built here is never
    ''' added to the grid and only supplies the True and False values. If no such column exists,
    ''' Cells(nombre) throws. It always returns True.
    ''' </summary>
    Public Function marcar_checkcolum(dtg As DataGridView, nombre As String, activado As Integer) As Boolean
        Dim comprobar As Boolean = True
        Dim chk_column As New DataGridViewCheckBoxColumn
        chk_column.TrueValue = True
        chk_column.FalseValue = False
        chk_column.HeaderText = nombre
        chk_column.Name = nombre
        For i = 0 To dtg.RowCount - 1
            Dim celda As DataGridViewCheckBoxCell = dtg.Rows(i).Cells(nombre)
            If activado = 1 Then
                celda.Value = chk_column.TrueValue
            Else
                celda.Value = chk_column.FalseValue
            End If
        Next
        Return comprobar
    End Function

    Public Function from_limpio(from_ As String) As String
        Dim from_txt As String = from_
        Dim str1 As String = "<"
        Dim str2 As String = ">"
        If from_.Contains("<") = True AndAlso from_.IndexOf(">") > from_.IndexOf("<") Then
            Dim inicio As Integer = from_.IndexOf(str1) + 1
            Dim fin As Integer = from_.IndexOf(str2)
            from_txt = from_.Substring(inicio, fin - inicio)
        End If
        Return from_txt
    End Function

    ''' <summary>
    ''' Factory keyed by number: 1 ComboBox, 2 TextBox, 3 DateTimePicker, 4 Label, 5 Button, 6
    ''' CheckBox, 7 ToolStrip, 8 NumericUpDown 0–100, 9 GroupBox, 10 NumericUpDown, 11 RadioButton.
    ''' Any other number returns Nothing. The result is typed Object. activo only affects 1 to 9.
    ''' </summary>
    Public Function crear_cuadro_herramienta(id_cuadro_herramienta As Integer, nombre As String, texto As String, tag As String, activo As Integer)
        Dim activo_bool As Boolean = IIf(activo = 1, True, False)
        If id_cuadro_herramienta = 1 Then
            Dim cb As New ComboBox
            cb.Name = nombre
            cb.Dock = DockStyle.Fill
            cb.Margin = New Padding(1)
            cb.DropDownStyle = ComboBoxStyle.DropDown
            cb.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            cb.AutoCompleteSource = AutoCompleteSource.ListItems
            ' An Integer is assigned to a String property here, so it is converted implicitly to
            ' "0".
            cb.SelectedText = 0
            cb.Tag = tag
            cb.Enabled = activo_bool
            Return cb
        ElseIf id_cuadro_herramienta = 2 Then
            Dim tb As New TextBox
            tb.Name = nombre
            tb.Text = texto
            tb.TextAlign = HorizontalAlignment.Center
            tb.Dock = DockStyle.Fill
            tb.Margin = New Padding(1)
            tb.Multiline = False
            tb.Tag = tag
            tb.Enabled = activo_bool
            Return tb
        ElseIf id_cuadro_herramienta = 3 Then
            Dim dtp As New DateTimePicker
            dtp.Name = nombre
            dtp.Format = DateTimePickerFormat.Short
            dtp.Dock = DockStyle.Fill
            dtp.Tag = tag
            dtp.Enabled = activo_bool
            Return dtp
        ElseIf id_cuadro_herramienta = 4 Then
            Dim lbl As New Label
            lbl.Name = nombre
            lbl.Text = texto
            lbl.Dock = DockStyle.Fill
            lbl.Margin = New Padding(1)
            lbl.TextAlign = ContentAlignment.MiddleCenter
            lbl.Tag = tag
            lbl.Enabled = activo_bool
            Return lbl
        ElseIf id_cuadro_herramienta = 5 Then
            Dim btn As New Button
            btn.Name = nombre
            btn.Text = texto
            btn.Tag = tag
            btn.Dock = DockStyle.Fill
            btn.Margin = New Padding(1)
            btn.FlatStyle = FlatStyle.Flat
            btn.FlatAppearance.MouseOverBackColor = Color.PaleGreen
            btn.FlatAppearance.BorderSize = 1
            btn.FlatAppearance.BorderColor = Color.DarkGray
            btn.BackColor = Color.Transparent
            btn.TextAlign = ContentAlignment.MiddleCenter
            btn.Enabled = activo_bool
            Return btn
        ElseIf id_cuadro_herramienta = 6 Then
            Dim chk As New CheckBox()
            chk.Name = nombre
            chk.Text = texto
            chk.Dock = DockStyle.Fill
            chk.Margin = New Padding(1)
            chk.TextAlign = ContentAlignment.MiddleCenter
            chk.Tag = tag
            chk.Enabled = activo_bool
            chk.Checked = False
            Return chk
        ElseIf id_cuadro_herramienta = 7 Then
            Dim ts As New ToolStrip()
            ts.Name = nombre
            ts.Dock = DockStyle.Fill
            ts.Margin = New Padding(1)
            ts.Tag = tag
            ts.Enabled = activo_bool
            Return ts
        ElseIf id_cuadro_herramienta = 8 Then
            Dim ts As New NumericUpDown()
            ts.Name = nombre
            ts.Dock = DockStyle.Fill
            ts.Margin = New Padding(1)
            ts.Tag = tag
            ts.Enabled = activo_bool
            ts.Maximum = 100
            ts.Minimum = 0
            ts.DecimalPlaces = 0
            Return ts
        ElseIf id_cuadro_herramienta = 9 Then
            Dim gb As New GroupBox
            gb.Name = nombre
            gb.Dock = DockStyle.Fill
            gb.Margin = New Padding(1)
            gb.Tag = tag
            gb.Enabled = activo_bool
            Return gb
        ElseIf id_cuadro_herramienta = 10 Then
            Dim nud As New NumericUpDown
            nud.Name = nombre
            nud.Dock = DockStyle.Fill
            nud.Margin = New Padding(1)
            nud.Tag = tag
            Return nud
        ElseIf id_cuadro_herramienta = 11 Then
            Dim rb As New RadioButton
            rb.Name = nombre
            rb.Text = texto
            rb.Dock = DockStyle.Fill
            rb.Margin = New Padding(1)
            rb.Tag = tag
            Return rb
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sends an HTML mail through the configured SMTP server on port 587 with EnableSsl. It returns
    ''' 1 after a successful send, and 0 after any exception, which is shown to the user and logged
    ''' to cptcn_log.
    ''' </summary>
    Function enviar(cuenta_mail As String, pass As String, asunto As String, para As String, concopia As List(Of String), adjuntos As List(Of String), texto As String, dt As DataTable, body As Integer) As Long
        Dim enviado As Long = 0
        Try
            Dim smtp = New SmtpClient(My.Settings.Servidor_SMTP, 587)
            Dim email As New MailMessage
            ' para may hold several addresses separated by ";". An empty piece, for example from a
            ' trailing ";", makes MailAddress throw, and the send goes to the Catch.
            If para.Contains(";") = True Then
                Dim para_por_punto_y_coma() = para.Split(";")
                For Each item In para_por_punto_y_coma
                    Dim sendTo = New MailAddress(item)
                    email.To.Add(sendTo)
                Next
            Else
                Dim sendTo = New MailAddress(para)
                email.To.Add(sendTo)
            End If

            Dim comma As String = ""
            If concopia.Count <> 0 Then

                ' The list is joined by prepending and then split again, so the addresses end up
                ' in reverse order: {"a","b"} gives "b;a;", then "b;a", then b and a. An entry
                ' that contains ";" is split into several addresses.
                For Each str As String In concopia
                    comma = str + ";" + comma
                Next
                comma = comma.Substring(0, comma.Length - 1)
                Dim separate() As String = comma.Split(";"c)

                If separate.Count > 0 Then
                    Dim sendCC As MailAddress
                    For Each item In separate
                        sendCC = New MailAddress(item)
                        email.CC.Add(sendCC)
                    Next
                End If
            End If

            email.From = New MailAddress(Panel_Inicio.usuario + "@solvirel-e.com")
            email.IsBodyHtml = True
            email.Subject = asunto
            email.IsBodyHtml = True
            ' Mono's SmtpClient writes a view with no Body beside attachments without its MIME boundary,
            ' and drops the view's image: with an empty Body it sends them as multipart/alternative.
            email.Body = ""
            'Agrego los archivos adjuntos
            If adjuntos.Count <> 0 Then
                For Each path_file As String In adjuntos
                    ' A path longer than 254 characters is copied, keeping its file name, into a
                    ' fixed local folder and attached from there, overwriting any file with that
                    ' name. If the folder is missing, File.Copy throws and the send is reported as
                    ' failed.
                    If path_file.Length > 254 Then
                        Dim split() = path_file.Split("\")
                        Dim nombre_file = split(split.Count - 1)
                        Dim path_new = "C:\BralaTro\" + nombre_file
                        System.IO.File.Copy(path_file, path_new, True)
                        path_file = path_new
                    End If
                    Dim attachment = New Attachment(path_file)
                    email.Attachments.Add(attachment)
                Next
            End If

            Dim htmlView As AlternateView
            ' body 1 sends the signature with text, and body 2 adds a table built from dt. Any
            ' other value leaves htmlView as Nothing, AlternateViews.Add throws, and the method
            ' returns 0.
            If body = 1 Then
                htmlView = convertToHTML_firma_correo_facturacion_mas_texto(texto)
            ElseIf body = 2 Then
                htmlView = convertToHTML_tabla_estado_facturas(texto, dt)
            End If
            email.AlternateViews.Add(htmlView)

            smtp.Credentials = New System.Net.NetworkCredential(Panel_Inicio.usuario + "@solvirel-e.com", Panel_Inicio.contraseña)
            smtp.EnableSsl = True
            smtp.Send(email)
            enviado = 1
            ' Disposing the attachments and the message releases the file handles opened by
            ' Attachment and the streams held by the view.
            For Each adjunto In email.Attachments
                adjunto.Dispose()
            Next

            email.Attachments.Clear()
            email.Dispose()
            smtp.Dispose()

        Catch ex As Exception
            MsgBox("Excepcion: " + ex.Message)
            ejecutar_insert("INSERT INTO cptcn_log (descripcion, ex, e_crear, f_crear) VALUES ('enviado = 0, " + escapar_sql(para.Replace("'", """")) + ", " + escapar_sql(asunto.Replace("'", """")) + "', '" + escapar_sql(ex.Message.Replace("'", """")) + "', " + _auth_id + ", Now())")
            enviado = 0
        End Try

        Return enviado
    End Function

    ''' <summary>
    ''' The signature image is converted to bytes and attached as a LinkedResource whose ContentId
    ''' IMG1 matches the cid:IMG1 in the img tag, so clients show it inline. The template's
    ''' {{imagen}}, {{texto}} and {{tabla}} markers are replaced, with the table left empty. texto
    ''' is inserted as raw HTML.
    ''' </summary>
    Public Shared Function convertToHTML_firma_correo_facturacion_mas_texto(ByVal texto As String) As AlternateView
        Dim Img As LinkedResource = Nothing
        Dim imagen_html As String = "<img src='cid:IMG1'/>"
        Dim newByte As Byte()
        Dim newImageStream As MemoryStream
        Dim Img_ As New ImageConverter
        newByte = Img_.ConvertTo(My.Resources.firma_solvirel, GetType(Byte()))
        newImageStream = New MemoryStream(newByte)
        ' The MemoryStream must stay open, because the LinkedResource reads it only when the
        ' message is sent.
        Img = New LinkedResource(newImageStream, "image/gif")
        Img.ContentId = "IMG1"

        Dim cuerpo_htmlview As String = My.Resources.Facturación_Proveedores.Trim()

        Dim htmlView As AlternateView = AlternateView.CreateAlternateViewFromString(cuerpo_htmlview.Replace("{{imagen}}", imagen_html).Replace("{{texto}}", texto).Replace("{{tabla}}", ""), System.Text.Encoding.UTF8, "text/html")

        htmlView.LinkedResources.Add(Img)


        Return htmlView

    End Function
    ''' <summary>
    ''' Same as the previous method, except that {{tabla}} receives the HTML table built from dt.
    ''' </summary>
    Public Shared Function convertToHTML_tabla_estado_facturas(ByVal texto As String, dt As DataTable) As AlternateView
        Dim Img As LinkedResource = Nothing
        Dim imagen_html As String = "<img src='cid:IMG1'/>"
        Dim newByte As Byte()
        Dim newImageStream As MemoryStream
        Dim Img_ As New ImageConverter
        newByte = Img_.ConvertTo(My.Resources.firma_solvirel, GetType(Byte()))
        newImageStream = New MemoryStream(newByte)
        Img = New LinkedResource(newImageStream, "image/gif")
        Img.ContentId = "IMG1"

        Dim cuerpo_htmlview As String = My.Resources.Facturación_Proveedores.Trim()

        Dim tabla As String = convertir_datatable_a_html(dt)

        Dim htmlView As AlternateView = AlternateView.CreateAlternateViewFromString(cuerpo_htmlview.Replace("{{imagen}}", imagen_html).Replace("{{texto}}", texto).Replace("{{tabla}}", tabla), System.Text.Encoding.UTF8, "text/html")

        htmlView.LinkedResources.Add(Img)


        Return htmlView

    End Function

    ''' <summary>
    ''' Builds a bordered HTML table with one header cell per column and one row per DataRow, taking
    ''' cell text from ToString. When dt has no rows, the result is Nothing, and String.Replace then
    ''' just removes the {{tabla}} marker.
    ''' </summary>
    Public Shared Function convertir_datatable_a_html(dt As DataTable) As String
        Dim tabla As String
        If dt.Rows.Count > 0 Then
            Dim table_cabcero As String = "<table class=MsoTable15List6Colorful border=1 cellspacing=0 cellpadding=0
 style='border-collapse:collapse;border:none;mso-border-alt:solid windowtext 1.5pt;
 mso-yfti-tbllook:1184;mso-padding-alt:0cm 5.4pt 0cm 5.4pt;mso-border-insideh:
 1.5pt solid windowtext;mso-border-insidev:1.5pt solid windowtext'>" + vbCr
            Dim col_th As String = "<tr style='mso-yfti-irow:-1;mso-yfti-firstrow:yes;mso-yfti-lastfirstrow:yes'>" + vbCr
            For Each column As DataColumn In dt.Columns
                col_th += "<th style='mso-yfti-irow:-1;mso-yfti-firstrow:yes;mso-yfti-lastfirstrow:yes'>" + column.ColumnName + "</th>" + vbCr
            Next
            col_th += "</tr>" + vbCr
            Dim th As String = "<tr style='mso-yfti-irow:-1;mso-yfti-firstrow:yes;mso-yfti-lastfirstrow:yes'>" + vbCr + col_th + vbCr + "</tr>"
            Dim ls_tr As String = "<tr style='mso-yfti-irow:-1;mso-yfti-firstrow:yes;mso-yfti-lastfirstrow:yes'>" + vbCr
            For Each dr As DataRow In dt.Rows
                Dim col_data As String = ""
                For Each c In dt.Columns
                    col_data += "<td valign=top style='border:solid windowtext 1.5pt;
  padding:0cm 5.4pt 0cm 5.4pt'>" + dr(c).ToString + "</td>" + vbCr
                Next
                ' After each data row, the current row is closed and the next one opened in
                ' advance, so the string always ends with an opening tag that has no content.
                ls_tr += col_data + vbCr + "</tr>" + vbCr + "<tr style='mso-yfti-irow:-1;mso-yfti-firstrow:yes;mso-yfti-lastfirstrow:yes'>" + vbCr
            Next
            ' 78 is the length of that trailing opening "<tr style='…'>" tag (77 characters) plus
            ' vbCr. Any change to that tag's text must change this number too.
            Dim retirar = ls_tr.Substring(0, ls_tr.Length - 78)
            Dim tr = retirar
            Dim table_final As String = "</table>"
            tabla = table_cabcero + col_th + retirar + table_final
        End If

        Return tabla
    End Function

    ''' <summary>
    ''' Left clicks toggle a button between selected (PaleGreen, Tag 1) and unselected (default
    ''' Control colour, Tag 0). The colour decides the current state and Tag follows it. Other mouse
    ''' buttons are ignored.
    ''' </summary>
    Public Sub seleccionar_boton(sender As Button, e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            If sender.BackColor = Color.PaleGreen Then
                sender.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Control)
                sender.Tag = 0
            Else
                sender.BackColor = Color.PaleGreen
                sender.Tag = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces characters that can't appear in file names with "_"; tipo 1 also replaces "&lt;"
    ''' and "&gt;". "a:b?c" becomes "a_b_c".
    ''' </summary>
    Public Function normalizar_nombre_fichero(texto As String, tipo As Integer) As String
        Dim caracteres_especiales As New List(Of String)
        caracteres_especiales.Add("\")
        caracteres_especiales.Add("/")
        caracteres_especiales.Add("?")
        caracteres_especiales.Add("¿")
        caracteres_especiales.Add(":")
        caracteres_especiales.Add("'")
        caracteres_especiales.Add("·")
        caracteres_especiales.Add("""")
        Select Case tipo
            Case 1
                caracteres_especiales.Add(">")
                caracteres_especiales.Add("<")
        End Select


        Dim letra As New List(Of String)
        For i As Integer = 1 To Len(texto)
            letra.Add(Mid(texto, i, 1))
        Next

        ' Each matching character triggers a replace across the whole text, so repeated characters
        ' are replaced again with no further effect. Regex.Escape is needed because "\" and "?"
        ' are regex metacharacters.
        For Each str As String In letra
            For Each str_replace In caracteres_especiales
                If str = str_replace Then
                    texto = Regex.Replace(texto, Regex.Escape(str), "_")
                End If
            Next
        Next

        Return texto
    End Function

    ''' <summary>
    ''' Returns a GroupBox that fills its parent, with 3-pixel padding and margin and bold Arial 9
    ''' text.
    ''' </summary>
    Public Function crear_gb(nombre As String, texto As String, tag As String) As GroupBox
        Dim gb_aviso_facturacion As New GroupBox
        gb_aviso_facturacion.Name = nombre
        gb_aviso_facturacion.Text = texto
        gb_aviso_facturacion.Tag = tag
        gb_aviso_facturacion.Padding = New Padding(3)
        gb_aviso_facturacion.Margin = New Padding(3)
        gb_aviso_facturacion.Dock = DockStyle.Fill
        gb_aviso_facturacion.Font = New System.Drawing.Font("arial", 9, Drawing.FontStyle.Bold)
        Return gb_aviso_facturacion
    End Function

    Public Function crear_tlp(nombre As String, col As Integer, fila As Integer, tag As String) As TableLayoutPanel
        Dim tbl As New TableLayoutPanel
        tbl.Location = New Point(1, 1)
        tbl.Name = nombre
        tbl.Padding = New Padding(1)
        tbl.Margin = New Padding(1)
        tbl.ColumnCount = col
        tbl.RowCount = fila
        tbl.AutoSize = True
        tbl.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink

        ' Every row and column gets the same percent weight, 1/n. Percent styles are shared in
        ' proportion, so four columns at 0.25 each split the width evenly. A count of 0 adds no
        ' styles.
        For i = 0 To tbl.RowCount - 1
            tbl.RowStyles.Add(New RowStyle(SizeType.Percent, 1 / tbl.RowCount))
        Next

        For i = 0 To tbl.ColumnCount - 1
            tbl.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 1 / tbl.ColumnCount))
        Next
        tbl.Dock = DockStyle.Fill
        tbl.Tag = tag
        Return tbl
    End Function

    ''' <summary>
    ''' Copies the selected rows, or every row when none is selected, into Tabla by column position.
    ''' Tabla must therefore have at least as many columns as the grid, in the same order.
    ''' </summary>
    Public Function ExportarDataGridViewADataTable(miDataGrid As DataGridView, ByRef Tabla As DataTable) As DataTable
        Try
            Dim fila As DataRow
            Dim miNumColumnas As Integer

            miNumColumnas = miDataGrid.ColumnCount

            If miDataGrid.SelectedRows.Count > 0 Then
                For Each r As DataGridViewRow In miDataGrid.SelectedRows
                    fila = Tabla.NewRow
                    For j As Integer = 0 To miNumColumnas - 1
                        fila(j) = r.Cells(j).Value
                    Next
                    Tabla.Rows.Add(fila)
                Next
            Else
                For Each r As DataGridViewRow In miDataGrid.Rows
                    fila = Tabla.NewRow
                    For j As Integer = 0 To miNumColumnas - 1
                        fila(j) = r.Cells(j).Value
                    Next
                    Tabla.Rows.Add(fila)
                Next
            End If

        Catch ex As Exception
        Finally
            ' This only clears the local parameter; the caller's grid is not affected.
            miDataGrid = Nothing
        End Try
        Return Tabla
    End Function
End Class
