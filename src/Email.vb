Imports MySqlConnector
Imports OpenPop.Pop3
Imports OpenPop.Mime
Imports System.Net.Mail
Imports System.IO

''' <summary>
''' Form that composes an invoice-return reply, sends it and then records the return elsewhere.
''' Before the form loads, the caller must fill dt_factura_devuelta, cuenta_mail and pass, which are
''' used for sending, and id_cuenta_mail_solvirel, which is used to resolve the attachment path.
''' </summary>
Public Class Email
    Public _auth_id As String
    Public _id_acceso As Integer
    Public _permisos As ArrayList
    ''' <summary>
    ''' valores_generales reads the columns id_hash_file, hash_file, id_list_uid, nombre_file,
    ''' ACCOUNTING$DOCUMENTREFNUMBER, ID_DOC and cod_list_uid from this table, so it needs all of
    ''' them.
    ''' </summary>
    Public dt_factura_devuelta As New DataTable
    Public cuenta_mail As String
    Public pass As String
    Public id_cuenta_mail_solvirel As Integer
    ''' <summary>
    ''' The fields from here down hold per-message state. valores_generales fills them, Load and
    ''' cb_asunto_SelectedIndexChanged build on them, and bt_enviar_Click and
    ''' guardar_en_bbdd_comunicacion_proveedores read them, so that order of calls must hold.
    ''' </summary>
    Dim id_list_uid As String = ""
    Dim id_hash_file As String = ""
    Dim hash_file As String = ""
    Dim nombre_file As String = ""
    Dim ACCOUNTING_DOCUMENTREFNUMBER As String = ""
    ''' <summary>
    ''' Full path of the returned document, resolved by Formatos_dtg.obtener_ruta from nombre_file
    ''' and id_doc.
    ''' </summary>
    Dim ruta_completa As String = ""
    ''' <summary>
    ''' Holds the literal text NULL when ID_DOC is empty. It also names the folder and the .QDOC
    ''' file edited after sending.
    ''' </summary>
    Dim id_doc As String = ""
    Dim cod_list_uid As String = ""
    ''' <summary>
    ''' Starts as the original sender and may be swapped for the edited tb_para text at send time.
    ''' </summary>
    Dim para As String = ""
    Dim asunto As String = ""
    Dim factura As String = ""
    Dim empresa As String = ""
    Dim texto_por_defecto As String = ""
    ''' <summary>
    ''' Copy recipients, drawn three per row in tlp_concopia starting at row 1, so row 0 is left
    ''' free.
    ''' </summary>
    Dim list_cc As New List(Of String)
    ''' <summary>
    ''' Each entry is a Hashtable with the keys nombre_corto and ruta_completa. eliminar_adjunto
    ''' matches a label's Name against nombre_corto.
    ''' </summary>
    Dim list_adjuntos As New List(Of Hashtable)

Public Sub New()

    ' Llamada necesaria para el Diseñador.
    InitializeComponent()

    ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

End Sub

    ''' <summary>
    ''' id_acceso arrives as a String and is converted on assignment to the Integer field, so
    ''' non-numeric text throws here.
    ''' </summary>
    Public Sub New(_auth_id As String, id_acceso As String, permisos As ArrayList)

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()
        Me._auth_id = _auth_id
        Me._id_acceso = id_acceso
        Me._permisos = permisos
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Fills the reason combo, then fills the form from the returned-invoice row. The change
    ''' handler is attached only after the combo is loaded and cleared, so those steps do not write
    ''' a subject or body.
    ''' </summary>
    Private Sub Email_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim fn As New Funciones(_permisos, _auth_id)
        Dim dt_asuntos As New DataTable
        dt_asuntos = fn.consulta_datatable("SELECT m.id_motivo as codigo, m.cod_motivo as nombre FROM lanrato_motivos_respuesta_email as m WHERE  m.f_eliminar IS NULL AND tipo_correo = 'devol_factura';")
        fn.cargar_combobox(cb_asunto, dt_asuntos)
        ' valores_generales must run first because it sets id_list_uid and nombre_file. With no
        ' rows, everything below is skipped and the form shows only the reason list.
        If valores_generales(dt_factura_devuelta) Then
            Dim dt As New DataTable
            ' id_list_uid is concatenated unquoted, so it must be numeric text. from_limpio is
            ' preferred and from_ is used only when it is null.
            dt = fn.consulta_datatable("SELECT m.from_, m.from_limpio FROM lanrato_uids_email_descargados as m WHERE  m.id_list_uid = " & id_list_uid & " LIMIT 1")
            For Each fila As Object In dt.Rows
                para = IIf(IsDBNull(fila("from_limpio")), fila("from_"), fila("from_limpio"))
                ' empresa is the domain part up to its first dot, so a domain of acme.es gives
                ' acme. A sender without @ or a domain without a dot throws here.
                Dim empresa_ext As String = para.Split("@")(1)
                empresa = empresa_ext.Substring(0, empresa_ext.IndexOf("."))
            Next
            ' id_init is one past the first underscore, and id_end is the length up to a dot found
            ' within the last five characters. For 123_FAC77.pdf, id_init is 4 and the dot is at
            ' 9, so the length is 5 and factura is FAC77. With no dot there, the length goes
            ' negative and Substring throws.
            Dim id_init As Integer = nombre_file.ToString.IndexOf("_") + 1
            Dim id_end As Integer = nombre_file.ToString.IndexOf(".", nombre_file.ToString.Length - 5) - id_init
            factura = dt_factura_devuelta.Rows(0).Item("nombre_file").ToString.Substring(id_init, id_end)
            Me.Text = id_list_uid & " " & para & " " & factura
            tb_para.Text = para
            fn.cargar_combobox(cb_asunto, dt_asuntos)
            cb_asunto.ResetText()
            ' Under Mono ResetText leaves the first reason selected, so picking it would change nothing.
            cb_asunto.SelectedIndex = -1
            ' From here on, choosing a reason fills tb_asunto and tb_texto_por_defecto.
            AddHandler cb_asunto.SelectedIndexChanged, AddressOf cb_asunto_SelectedIndexChanged
            list_cc.Add("contabilidad.proveedores@empresa.example")
            ' Grid placement uses columns 0 to 2 and wraps to the next row after column 2.
            ' bt_anadir_concopia_Click repeats the same layout when it rebuilds.
            Dim conta_columna As Integer = 0
            Dim conta_fila As Integer = 1
            For Each cc In list_cc
                Dim cc_añadido As New Label
                cc_añadido = fn.crear_cuadro_herramienta(4, cc, cc, conta_columna & "_" & conta_fila, 1)
                cc_añadido.BorderStyle = BorderStyle.Fixed3D
                Me.tlp_concopia.Controls.Add(cc_añadido, conta_columna, conta_fila)
                If conta_columna = 2 Then
                    conta_columna = 0
                    conta_fila += 1
                Else
                    conta_columna += 1
                End If
            Next
            ' Attachment labels occupy columns 1 to 3 from row 0. The same layout is used by
            ' bt_anadir_adjunto_Click and eliminar_adjunto.
            conta_columna = 1
            conta_fila = 0
            Dim adjunto_añadido As New Label
            adjunto_añadido = fn.crear_cuadro_herramienta(4, nombre_file, factura, conta_columna & "_" & conta_fila, 1)
            adjunto_añadido.BorderStyle = BorderStyle.Fixed3D
            ' Double-clicking an attachment label removes it through eliminar_adjunto.
            AddHandler adjunto_añadido.DoubleClick, AddressOf eliminar_adjunto
            Me.tlp_adjuntar_doc.Controls.Add(adjunto_añadido, conta_columna, conta_fila)
            If conta_columna = 3 Then
                conta_columna = 1
                conta_fila += 1
            Else
                conta_columna += 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies each row into the fields, so with several rows the last row wins, and returns True if
    ''' at least one row exists. The path lookup and the list_adjuntos entry happen even with no
    ''' rows, and each call appends one more attachment.
    ''' </summary>
    Private Function valores_generales(dt As DataTable) As Boolean

        Dim result As Boolean = False
        For Each fila As Object In dt.Rows
            id_hash_file = fila("id_hash_file")
            hash_file = fila("hash_file")
            id_list_uid = fila("id_list_uid")
            nombre_file = fila("nombre_file")
            ACCOUNTING_DOCUMENTREFNUMBER = fila("ACCOUNTING$DOCUMENTREFNUMBER")
            ' An empty ID_DOC becomes the text NULL so the path lookup and the file names still
            ' get a value.
            id_doc = IIf(fila("ID_DOC").ToString.Length = 0, "NULL", fila("ID_DOC"))
            cod_list_uid = fila("cod_list_uid")
            result = True
        Next

        ' id_cuenta_mail_solvirel must already be set, since it is passed here during Load.
        Dim formatos_dtg As New Formatos_dtg(_permisos, _auth_id, id_cuenta_mail_solvirel)
        ruta_completa = formatos_dtg.obtener_ruta(nombre_file, id_doc)
        Dim ht_adjunto As New Hashtable
        ht_adjunto.Add("nombre_corto", nombre_file)
        ht_adjunto.Add("ruta_completa", ruta_completa)
        list_adjuntos.Add(ht_adjunto)

        Return result
    End Function

    Private Sub cb_asunto_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim fn As New Funciones(_permisos, _auth_id)
        Dim codigo_asunto As Integer = cb_asunto.SelectedValue
        Dim cod_motivo As String = ""
        If codigo_asunto <> 0 Then
            Dim dt_asuntos As New DataTable
            dt_asuntos = fn.consulta_datatable("SELECT m.* FROM lanrato_motivos_respuesta_email as m WHERE  m.f_eliminar IS NULL AND tipo_correo = 'devol_factura' and m.id_motivo = " & codigo_asunto & " LIMIT 1")
            For Each fila As Object In dt_asuntos.Rows
                cod_motivo = fila("cod_motivo")
                asunto = fila("asunto_motivo").ToString.Replace("@empresa", empresa).Replace("@factura", factura)
                texto_por_defecto = fila("texto_motivo").ToString.Replace("@motivo", cod_motivo).Replace("@factura", factura)
            Next
            tb_asunto.Text = asunto
            tb_texto_por_defecto.Text = texto_por_defecto
        End If
    End Sub

    ''' <summary>
    ''' Sends only after a Yes answer, since No and Cancel both abort. The body is built as HTML,
    ''' every attempt is logged, and only a result of 1 goes on to update the external records.
    ''' </summary>
    Private Sub bt_enviar_Click(sender As Object, e As EventArgs) Handles bt_enviar.Click
        Dim fn As New Funciones(_permisos, _auth_id)
        Dim cod_result As Integer = 0
        If MsgBox("Va a enviar un correo de devolución de factura, ¿Es correcto?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
            ' Asks only when the recipient box was edited after Load filled it.
            If para <> tb_para.Text Then
                Select Case MsgBox("El destinatario de correo es distinto al remitente original. ¿Quiere mantener el actual?. " & vbNewLine & "Pulse Si para enviar a " & tb_para.Text & vbNewLine _
                                   & " o pulse No para enviar a " & para & vbNewLine & ". Pulse Cancel para cancelar el envío", MsgBoxStyle.YesNoCancel, "caption")
                    Case vbYes
                        para = tb_para.Text
                    Case vbNo
                        para = para
                    Case vbCancel
                        ' Leaves without sending or logging anything.
                        GoTo fin
                End Select
            End If
            Dim asunto_email As String = tb_asunto.Text
            ' Lines are split on CR and each is prefixed with <br>. The LF of a CrLf pair stays at
            ' the start of the next piece, so a then b becomes "<br> a<br> " followed by LF and b,
            ' which HTML ignores.
            Dim num_rows_por_defecto As Integer = tb_texto_por_defecto.Text.Split(vbCr).Count
            Dim texto_por_defecto_email As String = ""
            For n As Integer = 0 To num_rows_por_defecto - 1
                texto_por_defecto_email = texto_por_defecto_email & "<br> " & tb_texto_por_defecto.Text.Split(vbCr)(n)
            Next
            Dim num_rows_libre As Integer = tb_texto_libre.Text.Split(vbCr).Count
            Dim texto_libre_email As String = ""
            For n As Integer = 0 To num_rows_libre - 1
                texto_libre_email = texto_libre_email & "<br> " & tb_texto_libre.Text.Split(vbCr)(n)
            Next
            ' Body layout is the default text, a break, the free text, a break, and a fixed
            ' closing line.
            Dim cuerpo_mensaje As String = texto_por_defecto_email & " <br> " & texto_libre_email & " <br> Gracias, un saludo."
            Dim adjuntos_email As New List(Of String)
            ' Only the ruta_completa values are sent; nombre_corto serves just for the labels.
            For Each item In list_adjuntos
                For Each it As DictionaryEntry In item
                    If it.Key = "ruta_completa" Then
                        Dim dir_adjunto As String = it.Value
                        adjuntos_email.Add(dir_adjunto)
                    End If
                Next
            Next
            Dim adjuntos_email_str As String = ""
            If adjuntos_email.Count <> 0 Then
                For Each adj In adjuntos_email
                    ' Each path is prepended with backslashes doubled, and the trailing semicolon
                    ' is cut. For paths A then B this gives B;A. The string is only logged,
                    ' because fn.enviar receives the lists themselves.
                    adjuntos_email_str = adj.ToString.Replace("\", "\\") & ";" & adjuntos_email_str
                Next
                adjuntos_email_str = adjuntos_email_str.Substring(0, adjuntos_email_str.Length - 1)
            End If
            Dim cc_email_str As String = ""
            ' Same reversed, semicolon-joined form for the logged copy list.
            If list_cc.Count <> 0 Then
                For Each c In list_cc
                    cc_email_str = c & ";" & cc_email_str
                Next
                cc_email_str = cc_email_str.Substring(0, cc_email_str.Length - 1)
            End If

            ' Column order must match the values passed to Rows.Add below.
            Dim dt_respuesta_email As New DataTable
            dt_respuesta_email.Columns.Add("id_list_uid")
            dt_respuesta_email.Columns.Add("id_motivo")
            dt_respuesta_email.Columns.Add("asunto")
            dt_respuesta_email.Columns.Add("texto")
            dt_respuesta_email.Columns.Add("para")
            dt_respuesta_email.Columns.Add("concopia")
            dt_respuesta_email.Columns.Add("adjuntos")
            dt_respuesta_email.Columns.Add("enviado")
            dt_respuesta_email.Columns.Add("e_crear")
            dt_respuesta_email.Columns.Add("f_crear")
            Dim dt_resultado As New DataTable
            ' A return value of 1 is treated as success in the check below.
            cod_result = fn.enviar(cuenta_mail, pass, asunto_email, para, list_cc, adjuntos_email, cuerpo_mensaje, dt_resultado, 1)
            dt_respuesta_email.Rows.Add(id_list_uid, cb_asunto.SelectedValue, asunto_email, cuerpo_mensaje, para, cc_email_str, adjuntos_email_str, cod_result, _auth_id, Now())
            ' The log row is written before the success check, so failed sends are recorded too,
            ' with their code in enviado.
            fn.insert_tabla(dt_respuesta_email, "lanrato_respuesta_email")
            If cod_result = 1 Then
                ' The composed HTML body becomes the return reason written to the external records
                ' and the QDOC file.
                guardar_en_bbdd_comunicacion_proveedores(cuerpo_mensaje)
                MsgBox("Mensaje enviado correctamente.")
            Else
                MsgBox("El mensaje no se ha enviado correctamente.")
            End If
        End If
fin:
    End Sub

    ''' <summary>
    ''' Accepts text containing both @ and a dot, with something on each side of the first @. A
    ''' duplicate is refused with a message, but the grid is still rebuilt.
    ''' </summary>
    Private Sub bt_anadir_concopia_Click(sender As Object, e As EventArgs) Handles bt_anadir_concopia.Click
        Dim fn As New Funciones(_permisos, _auth_id)
        Dim concopia As String = tb_concopia.Text
        If Not concopia.Contains("@") Or Not concopia.Contains(".") Then
            MsgBox("El texto introducido no tiene el formato correcto. Proceso cancelado")
            Exit Sub
        End If
        ' This indexing is reached only when the check above found an @, so element 1 exists. For
        ' example, @b.c fails here because the left side is empty.
        If concopia.Split("@")(0).Length = 0 Or concopia.Split("@")(1).Length = 0 Then
            MsgBox("El texto introducido no tiene el formato correcto. Proceso cancelado")
            Exit Sub
        End If
        ' Matching is exact and case-sensitive, so addresses differing only in case are both kept.
        If Not list_cc.Contains(concopia) Then
            list_cc.Add(concopia)
        Else
            MsgBox("El destinatario ya está introducido")
        End If
        ' Removes every label except lb_concopia, then redraws the whole list from column 0 of row
        ' 1.
        For Each con As Label In fn.ObtenerControles(Of Label)(tlp_concopia)
            If con.Name <> "lb_concopia" Then
                tlp_concopia.Controls.Remove(con)
            End If
        Next
        Dim conta_columna As Integer = 0
        Dim conta_fila As Integer = 1
        For Each cc In list_cc
            Dim cc_añadido As New Label
            cc_añadido = fn.crear_cuadro_herramienta(4, cc, cc, conta_columna & "_" & conta_fila, 1)
            cc_añadido.BorderStyle = BorderStyle.Fixed3D
            Me.tlp_concopia.Controls.Add(cc_añadido, conta_columna, conta_fila)
            If conta_columna = 2 Then
                conta_columna = 0
                conta_fila += 1
            Else
                conta_columna += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the chosen file to list_adjuntos and redraws every attachment label. Repeated files are
    ''' not checked, and a cancelled dialog changes nothing.
    ''' </summary>
    Private Sub bt_anadir_adjunto_Click(sender As Object, e As EventArgs) Handles bt_anadir_adjunto.Click
        Dim fn As New Funciones(_permisos, _auth_id)
        Dim openFileDialog1 As New OpenFileDialog
        Dim dir_adjunto As String = ""
        Dim nombre_adjunto As String = ""
        Dim hs_adjunto As New Hashtable
        Dim conta_columna As Integer = 0
        Dim conta_fila As Integer = 0
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            dir_adjunto = Path.GetDirectoryName(openFileDialog1.FileName)
            nombre_adjunto = openFileDialog1.SafeFileName
            hs_adjunto.Add("nombre_corto", nombre_adjunto)
            ' Rebuilding the path from the folder and SafeFileName gives the same full path the
            ' dialog returned.
            hs_adjunto.Add("ruta_completa", dir_adjunto & "\" & nombre_adjunto)
            list_adjuntos.Add(hs_adjunto)
            ' Unlike the copy grid, all labels here are removed before the redraw.
            For Each con As Label In fn.ObtenerControles(Of Label)(tlp_adjuntar_doc)
                tlp_adjuntar_doc.Controls.Remove(con)
            Next
            conta_columna = 1
            conta_fila = 0
            For Each item In list_adjuntos
                Dim nombre_corto As String = ""
                For Each it As DictionaryEntry In item
                    If it.Key = "nombre_corto" Then
                        nombre_corto = it.Value
                    End If
                Next
                Dim nombre_corto_añadido As New Label
                nombre_corto_añadido = fn.crear_cuadro_herramienta(4, nombre_corto, nombre_corto, conta_columna & "_" & conta_fila, 1)
                nombre_corto_añadido.BorderStyle = BorderStyle.Fixed3D
                AddHandler nombre_corto_añadido.DoubleClick, AddressOf eliminar_adjunto
                Me.tlp_adjuntar_doc.Controls.Add(nombre_corto_añadido, conta_columna, conta_fila)
                If conta_columna = 3 Then
                    conta_columna = 1
                    conta_fila += 1
                Else
                    conta_columna += 1
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes every attachment whose nombre_corto equals the double-clicked label's Name, so two
    ''' files with the same name go together. The grid is then redrawn. When nothing matches, the
    ''' list is kept and only the labels are rebuilt.
    ''' </summary>
    Public Sub eliminar_adjunto(sender As Object, e As EventArgs)
        Dim fn As New Funciones(_permisos, _auth_id)
        Dim label_actual As New Label
        label_actual = CType(sender, Label)
        Dim nombre_label As String = label_actual.Name
        Dim existe_en_adjuntos As Boolean = False
        For Each item In list_adjuntos
            For Each it As DictionaryEntry In item
                If it.Key = "nombre_corto" Then
                    If nombre_label = it.Value Then
                        existe_en_adjuntos = True
                        Exit For
                    End If
                End If
            Next
        Next

        For Each lb As Label In fn.ObtenerControles(Of Label)(tlp_adjuntar_doc)
            tlp_adjuntar_doc.Controls.Remove(lb)
        Next
        Dim conta_columna As Integer = 1
        Dim conta_fila As Integer = 0
        ' The loop walks backwards so that removing an entry does not shift the entries still to
        ' be checked.
        For i As Integer = list_adjuntos.Count - 1 To 0 Step -1
            Dim ht_adjunto As New Hashtable
            ht_adjunto = list_adjuntos(i)
            If existe_en_adjuntos AndAlso CStr(ht_adjunto("nombre_corto")) = nombre_label Then
                list_adjuntos.Remove(ht_adjunto)
            End If
        Next
        ' After the last attachment is removed, the grid stays empty and nothing is redrawn.
        If list_adjuntos.Count = 0 Then
            GoTo fin
        End If
        ' nombre_label is reused to hold each remaining entry's nombre_corto while redrawing.
        For Each item In list_adjuntos
            For Each it As DictionaryEntry In item
                If it.Key = "nombre_corto" Then
                    nombre_label = it.Value
                End If
            Next
            Dim label_añadido As New Label
            label_añadido = fn.crear_cuadro_herramienta(4, nombre_label, nombre_label, conta_columna & "_" & conta_fila, 1)
            label_añadido.BorderStyle = BorderStyle.Fixed3D
            AddHandler label_añadido.DoubleClick, AddressOf eliminar_adjunto
            Me.tlp_adjuntar_doc.Controls.Add(label_añadido, conta_columna, conta_fila)
            If conta_columna = 3 Then
                conta_columna = 1
                conta_fila += 1
            Else
                conta_columna += 1
            End If
        Next
fin:
    End Sub

    ''' <summary>
    ''' Runs after a successful send. It finds the general index by document reference, runs the
    ''' configured SQL updates (filter 110) and logs each one, then edits the document's QDOC file
    ''' for each configured marker (filter 111). It shows the collected errors, or Correcto, and
    ''' returns True only when none occurred. bt_enviar_Click ignores the returned value.
    ''' </summary>
    Private Function guardar_en_bbdd_comunicacion_proveedores(causa As String) As Boolean
        Dim consultas As New Consultas(_permisos, _auth_id)
        Dim fn As New Funciones(_permisos, _auth_id)
        Dim result As Boolean = False
        ' The document reference is concatenated unquoted, so it must be numeric text for the
        ' lookup to match.
        Dim id_gen_index As String = fn.consulta_string("SELECT m.ID_GENERAL_INDEX FROM lanrato.GENERAL_INDEX as m WHERE m.ACCOUNTING$DOCUMENTREFNUMBER = " & ACCOUNTING_DOCUMENTREFNUMBER & ";", "ID_GENERAL_INDEX")
        ' The text prefixed to causa depends on the value of _auth_id, and any other value gets
        ' the FCT prefix.
        If _auth_id = 11534 Then
            causa = "UNO. " & causa
        ElseIf _auth_id = 7969 Then
            causa = "DOS. " & causa
        Else
            causa = "FCT. " & causa
        End If
        ' The SQL placeholders get yyyy-MM-dd, while the file placeholders below get the regional
        ' short date made from this same text.
        Dim fecha_actual As String = Now().ToString("yyyy-MM-dd")
        Dim valor_devuelta As String = "Devuelta"
        Dim valor_incontabilizable As String = "Incontabilizable"
        Dim updates_sage As New List(Of String)
        Dim dt_updates_sage As New DataTable
        ' Each row holds an SQL template with the placeholders replaced below.
        dt_updates_sage = consultas.consulta_datatable(1, "SELECT m.consulta_sql FROM lanrato_matching_bills_configuracion as m WHERE m.f_eliminar IS NULL AND m.filtro_ejecutar = 110;")
        Dim SQL_ As String = ""
        For Each fila As Object In dt_updates_sage.Rows
            SQL_ = ""
            ' @causa is replaced first with its quotes doubled, so any placeholder text inside
            ' causa is also replaced by the later calls. Removing <br> drops the HTML line breaks
            ' of the body from the SQL.
            SQL_ = fila("consulta_sql").ToString.Replace("@causa", causa.Replace("'", "''")).Replace("@incontabilizable", valor_incontabilizable).Replace("@fecha", fecha_actual).Replace("@devuelta", valor_devuelta).Replace("@id_general_index", id_gen_index).Replace("<br>", "")
            updates_sage.Add(SQL_)
        Next
        Dim resultado_update As String = ""
        For Each update_s In updates_sage
            Dim cod_result As Integer = consultas.ejecutar_update_sage(update_s)
            Dim dt_result As New DataTable
            dt_result.Columns.Add("resultado")
            dt_result.Columns.Add("sql_")
            dt_result.Columns.Add("e_crear")
            dt_result.Columns.Add("f_crear")
            ' cod_result is compared with False, which converts to 0. So 0 is logged as error and
            ' any other code as correcto, and single quotes in the stored SQL become double
            ' quotes.
            dt_result.Rows.Add(IIf(cod_result = False, "error", "correcto"), update_s.Replace("'", """"), _auth_id, Now())
            consultas.insert_tabla(dt_result, "lanrato_matching_bills_updates_ejecutados")
            If cod_result = False Then
                ' Failures are prepended, so the final message lists the newest one first.
                resultado_update = IIf(cod_result = False, "error", "correcto") & "_" & update_s.ToString & " - " & resultado_update
            End If
        Next
        Dim dt_ficheros_xml As New DataTable
        ' Rows are processed in id_matching order, which decides the fallback insertion below.
        dt_ficheros_xml = consultas.consulta_datatable(1, "SELECT m.ruta_ficheros_historicos, m.valor_inicio_fichero_qdoc, m.valor_fin_fichero_qdoc, m.campo_origen_programa FROM lanrato_matching_bills_configuracion as m WHERE m.f_eliminar IS NULL AND m.filtro_ejecutar = 111 ORDER BY m.id_matching;")
        Dim conta_ As Integer = 0
        For Each fila As Object In dt_ficheros_xml.Rows
            ' The base path must end with a separator, because id_doc and a backslash are appended
            ' straight to it.
            Dim ruta_fichero As String = fila("ruta_ficheros_historicos") & id_doc & "\"
            Dim nombre_fichero As String = id_doc & ".QDOC"
            Dim nombre_fichero_temp As String = id_doc & "_.QDOC"
            ' The search text is the start value directly followed by the end value. The
            ' replacement puts the filled campo_origen_programa between the same two values, and
            ' any search containing <AccountingStatus> is replaced by the fixed Processing
            ' element.
            Dim search_fichero As String = fila("valor_inicio_fichero_qdoc") & fila("valor_fin_fichero_qdoc")
            If search_fichero.Contains("<AccountingStatus>") Then
                search_fichero = "<AccountingStatus>Processing</AccountingStatus>"
            End If
            Dim reemplazo_fichero As String = fila("valor_inicio_fichero_qdoc") & fila("campo_origen_programa").ToString.Replace("@causa", System.Security.SecurityElement.Escape(causa.Replace("<br>", ""))).Replace("@incontabilizable", valor_incontabilizable).Replace("@fecha", FormatDateTime(fecha_actual, DateFormat.ShortDate)).Replace("@devuelta", valor_devuelta).Replace("<br>", "") & fila("valor_fin_fichero_qdoc")
            ' Line breaks are stripped so the replacement fits inside the single line being
            ' rewritten.
            reemplazo_fichero = reemplazo_fichero.Replace(vbNewLine, "").Replace(vbLf, "").Replace(vbCr, "")
            Try
                If File.Exists(ruta_fichero & nombre_fichero) Then
                    Dim lines_temp() As String = IO.File.ReadAllLines(ruta_fichero & nombre_fichero)
                    Dim contenido As String = ""
                    Dim reemplazada As Boolean = False
                    ' Every occurrence on a matching line is replaced. Lines are rejoined with CR
                    ' alone, so the rewritten file uses CR line endings even when nothing matched.
                    For Each line_temp In lines_temp
                        If line_temp.ToString.Contains(search_fichero) Then
                            line_temp = line_temp.Replace(search_fichero, reemplazo_fichero)
                            reemplazada = True
                        End If
                        contenido = contenido & line_temp & vbCr
                    Next
                    'Uso el texto para el contenido que pueda poner en la creacion de la causa de la devolucion
                    If Not reemplazada Then
                        ' conta_ counts the configuration rows whose marker was not found, so the
                        ' insertion after the State01 element happens only for the first such row.
                        ' A missing file does not count.
                        If conta_ = 0 Then
                            contenido = ""
                            For Each line_temp In lines_temp
                                If line_temp.ToString.Contains("<State01>No contabilizado</State01>") Then
                                    line_temp = line_temp.Replace("<State01>No contabilizado</State01>", "<State01>No contabilizado</State01><Varchar01P></Varchar01P><Varchar03P></Varchar03P>" & reemplazo_fichero & "<Varchar06P></Varchar06P><State01P></State01P><State02P></State02P><Date01P></Date01P>")
                                    reemplazada = True
                                End If
                                contenido = contenido & line_temp & vbCr
                            Next
                        End If
                        conta_ = conta_ + 1
                    End If
                    ' Writing to id_doc_.QDOC first and only then deleting and renaming keeps the
                    ' original intact if the write fails. Any exception is recorded, and the loop
                    ' continues with the next row.
                    Using writer As StreamWriter = File.CreateText(ruta_fichero & nombre_fichero_temp)
                        writer.Write(contenido)
                        writer.Flush()
                        writer.Close()
                    End Using
                    'Eliminar archivo
                    My.Computer.FileSystem.DeleteFile(ruta_fichero & nombre_fichero)
                    'Renombrar archivo
                    My.Computer.FileSystem.RenameFile(ruta_fichero & nombre_fichero_temp, nombre_fichero)
                End If
            Catch ex As Exception
                resultado_update = "error_" & ex.Message & " - " & resultado_update
            End Try
        Next
        ' Success means no SQL update failed and no file edit threw.
        If resultado_update.Length = 0 Then
            resultado_update = "Correcto"
            result = True
        End If
        MsgBox(resultado_update)
        Return result
    End Function

End Class
