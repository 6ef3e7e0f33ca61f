' Composes, sends and records a return-of-invoice email to the buyer behind one invoice, and after
' a first notice writes that notice into other records. On load, valores_generales takes the
' document number and attachment path from the first row of dt_factura_devuelta, and the recipient
' is then looked up from the order number. Choosing a reason in cb_asunto fills the subject and
' body and counts earlier notices. list_cc and list_adjuntos are shared state: the add and remove
' handlers edit them and rebuild their label grids, and bt_enviar_Click reads both to send and to
' write a log row. A successful send whose notice count is 1 then calls
' guardar_en_bbdd_comunicacion_compradores, which runs configured SQL updates and rewrites a QDOC
' file.
Imports System.IO

Public Class Email_compradores
    Public _auth_id As String
    Public _id_acceso As Integer
    Public _permisos As ArrayList

    ''' <summary>
    ''' Callers must set dt_factura_devuelta, cuenta_mail, pass and id_cuenta_mail_solvirel before
    ''' the form loads. Load and valores_generales read the table and the mail account id, and
    ''' bt_enviar_Click sends with cuenta_mail and pass.
    ''' </summary>
    Public dt_factura_devuelta As New DataTable
    Public cuenta_mail As String
    Public pass As String
    Public id_cuenta_mail_solvirel As Integer

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' id_acceso arrives as a String and is converted implicitly to Integer on assignment, so a
    ''' non-numeric value throws here.
    ''' </summary>
    Public Sub New(_auth_id As String, id_acceso As String, permisos As ArrayList)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me._auth_id = _auth_id
        Me._id_acceso = id_acceso
        Me._permisos = permisos
    End Sub

    Private id_list_uid As String = ""
    Private id_hash_file As String = ""
    Private hash_file As String = ""
    Private nombre_file As String = ""
    Private ACCOUNTING_DOCUMENTREFNUMBER As String = ""
    Private ID_GENERAL_INDEX As String = ""
    Private ruta_completa As String = ""
    Private id_doc As String = ""
    Private cod_list_uid As String = ""
    ''' <summary>
    ''' Notice number for the current document, set when a reason is chosen; it stays 0 until then,
    ''' and only the value 1 triggers the follow-up update after sending.
    ''' </summary>
    Private contar_avisos As Integer = 0

    Private para As String = ""
    Private asunto As String = ""
    Private factura As String = ""
    Private empresa As String = ""
    Private texto_por_defecto As String = ""

    ''' <summary>
    ''' Copy addresses sent with every email; it starts with two fixed addresses added on load, and
    ''' bt_anadir_concopia_Click refuses duplicates.
    ''' </summary>
    Private list_cc As New List(Of String)
    ''' <summary>
    ''' Each entry is a Hashtable with keys nombre_corto (the name removal matches against) and
    ''' ruta_completa (the path handed to the mail sender).
    ''' </summary>
    Private list_adjuntos As New List(Of Hashtable)
    Private Sub Email_compradores_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim f As New Funciones(_permisos, _auth_id)

        Dim dt_listado_motivos As New DataTable
        ' Only non-deleted reasons of type comprador are listed, with columns aliased codigo and
        ' nombre; the selection handler later treats cb_asunto.SelectedValue as an id_motivo.
        dt_listado_motivos = f.consulta_datatable("SELECT m.id_motivo as codigo, m.cod_motivo as nombre FROM lanrato_motivos_respuesta_email as m WHERE m.f_eliminar IS NULL AND tipo_correo = 'comprador';")
        Call f.cargar_combobox(Me.cb_asunto, dt_listado_motivos)

        ' Everything below runs only when the table has at least one row; with an empty table the
        ' form shows the reason list but no recipient, copies or attachment.
        If valores_generales(dt_factura_devuelta) Then
            ' The recipient is the buyer's Email, joined through the supplier order header on the
            ' first row's NumeroPedido; single quotes are doubled so the number stays inside the
            ' SQL literal, and LIMIT 1 takes one match when several exist.
            Me.para = f.consulta_string("SELECT c.Email FROM `lanrato`.Compradores as c
LEFT JOIN `murano`.murano_CabeceraPedidoProveedor as p on p.CP_Comprador=c.Cp_comprador
WHERE p.NumeroPedido = '" & dt_factura_devuelta.Rows(0)("NumeroPedido").ToString.Replace("'", "''") & "' LIMIT 1", "Email")
            Me.empresa = dt_factura_devuelta.Rows(0)("Razón Social").ToString
            Me.factura = dt_factura_devuelta.Rows(0)("Numero Factura").ToString
            Me.ID_GENERAL_INDEX = dt_factura_devuelta.Rows(0)("ID_GENERAL_INDEX").ToString

            Me.Text = Me.para & " " & Me.factura

            Me.tb_para.Text = para

            Call f.cargar_combobox(cb_asunto, dt_listado_motivos)
            cb_asunto.ResetText()
            ' Under Mono ResetText leaves the first reason selected, so picking it would change nothing.
            cb_asunto.SelectedIndex = -1

            ' The handler is attached only after the combobox is filled and cleared, so loading
            ' the list does not fire it and fill subject and body with a reason nobody chose.
            AddHandler cb_asunto.SelectedIndexChanged, AddressOf cb_asunto_SelectedIndexChanged

            Me.list_cc.Add("copia.compras1@empresa.example")
            Me.list_cc.Add("copia.compras2@empresa.example")

            Dim conta_columna As Integer = 0
            Dim conta_fila As Integer = 1

            ' Copy labels fill columns 0 to 2 starting at row 1: four addresses land at (0,1),
            ' (1,1), (2,1) and (0,2).
            For Each l_cc As String In list_cc
                Dim cc_añadido As New Label
                cc_añadido = f.crear_cuadro_herramienta(4, l_cc, l_cc, conta_columna & "_" & conta_fila, 1)
                cc_añadido.BorderStyle = BorderStyle.Fixed3D
                tlp_concopia.Controls.Add(cc_añadido, conta_columna, conta_fila)
                If conta_columna = 2 Then
                    conta_columna = 0
                    conta_fila = conta_fila + 1
                Else
                    conta_columna = conta_columna + 1
                End If
            Next

            conta_columna = 1
            conta_fila = 0

            Dim adjunto_añadido As New Label

            ' The attachment grid uses columns 1 to 3 starting at row 0; this first label stands
            ' for the file found by valores_generales, and double-clicking it runs
            ' eliminar_adjunto.
            adjunto_añadido = f.crear_cuadro_herramienta(4, nombre_file, factura, conta_columna & "_" & conta_fila, 1)
            adjunto_añadido.BorderStyle = BorderStyle.Fixed3D
            AddHandler adjunto_añadido.DoubleClick, AddressOf eliminar_adjunto
            tlp_adjuntar_doc.Controls.Add(adjunto_añadido, conta_columna, conta_fila)
            If conta_columna = 3 Then
                conta_columna = 1
                conta_fila = conta_fila + 1
            Else
                conta_columna = conta_columna + 1
            End If

        End If
    End Sub
    ''' <summary>
    ''' Reads only the first row and then leaves the loop, so it returns False for an empty table
    ''' and True otherwise. It records the document number and ID_DOC, looks up the stored file name
    ''' by document number, resolves the full path through Formatos_dtg and adds that pair as the
    ''' first attachment.
    ''' </summary>
    Private Function valores_generales(dt As DataTable) As Boolean
        Dim f As New Funciones(_permisos, _auth_id)

        Dim resultado As Boolean = False

        For Each row As Object In dt.Rows
            Me.ACCOUNTING_DOCUMENTREFNUMBER = row("Documento")

            ' An empty ID_DOC becomes the literal text "NULL", which is what obtener_ruta and
            ' later the QDOC folder and file names receive.
            Me.id_doc = IIf(row("ID_DOC").ToString.Length = 0, "NULL", row("ID_DOC"))

            Me.nombre_file = f.consulta_string("SELECT nombre_file FROM lanrato_uids_email_hash_files WHERE ACCOUNTING$DOCUMENTREFNUMBER = '" & Me.ACCOUNTING_DOCUMENTREFNUMBER.Replace("'", "''") & "' LIMIT 1", "nombre_file")

            ' = nuevo nombre_file que se ha creado que contiene la sociedad de empresa + año + mes + codigo_pedido

            '-----Convertimos nombre_file en ruta_file - Uso de la tabla de formatos_dtg
            Dim fo As New Formatos_dtg(_permisos, _auth_id, id_cuenta_mail_solvirel)
            ' Formatos_dtg is built with id_cuenta_mail_solvirel, so that field must be set before
            ' the form loads.
            Me.ruta_completa = fo.obtener_ruta(Me.nombre_file, Me.id_doc)
            '------

            Dim adjunto As Hashtable = New Hashtable From {{"nombre_corto", Me.nombre_file}, {"ruta_completa", Me.ruta_completa}}
            Me.list_adjuntos.Add(adjunto)

            resultado = True
            Exit For
        Next

        Return resultado
    End Function
    Private Sub cb_asunto_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim f As New Funciones(_permisos, _auth_id)
        ' With no selection SelectedValue is Nothing, which converts to 0, so the guard below
        ' leaves subject and body untouched.
        Dim codigo_asunto As Integer = cb_asunto.SelectedValue

        Dim cod_motivo As String = ""
        Dim dt_motivos As New DataTable

        If codigo_asunto <> 0 Then
            ' asunto = Motivo Factura || código empresa || codigo factura || 1er o 2ºo 3er aviso
            Me.contar_avisos = Integer.Parse(f.consulta_string("SELECT COUNT(*) as cuenta FROM lanrato_respuesta_email as m WHERE  m.f_eliminar IS NULL AND m.documento = '" & Me.ACCOUNTING_DOCUMENTREFNUMBER.Replace("'", "''") & "' LIMIT 1", "cuenta")) + 1

            dt_motivos = f.consulta_datatable("SELECT m.* FROM lanrato_motivos_respuesta_email as m WHERE  m.f_eliminar IS NULL AND m.tipo_correo = 'comprador' and m.id_motivo = " & codigo_asunto & " LIMIT 1")

            For Each Row As Object In dt_motivos.Rows
                cod_motivo = Row("cod_motivo")
                '--Remplazar valores@ por los verdaderos de Me.Dt_factura_devuelta
                Me.asunto = Row("asunto_motivo").ToString.Replace("@empresa", Me.empresa).Replace("@factura", Me.factura).Replace("@documento", Me.ACCOUNTING_DOCUMENTREFNUMBER) & " " & Me.contar_avisos.ToString() & "º aviso"
                ' The body template supports only @motivo, filled with the reason code, and
                ' @factura.
                Me.texto_por_defecto = Row("texto_motivo").ToString.Replace("@motivo", cod_motivo).Replace("@factura", Me.factura)
            Next

            Me.tb_asunto.Text = Me.asunto
            Me.tb_texto_por_defecto.Text = Me.texto_por_defecto
        End If
    End Sub

    Private Sub bt_enviar_Click(sender As Object, e As EventArgs) Handles bt_enviar.Click
        Dim f As New Funciones(_permisos, _auth_id)
        Dim resultado As Integer = 0

        ' Only Yes continues; No, Cancel or closing the box leave without sending or logging
        ' anything.
        Dim enviar As MsgBoxResult = MsgBox("Va a enviar un correo de devolución de factura, ¿Es correcto?", MsgBoxStyle.YesNoCancel)

        If enviar = MsgBoxResult.Yes Then
            ' When the recipient textbox was edited, Yes sends to the edited address, No keeps the
            ' looked-up one, and Cancel jumps to l_cancelar at the end of the method without
            ' sending.
            If Me.para <> Me.tb_para.Text Then
                Select Case MsgBox("El destinatario de correo es distinto al remitente original. ¿Quiere mantener el actual?. " & vbCrLf &
                                   "Pulse Si para enviar a " & Me.tb_para.Text & vbCrLf &
                                   " o pulse No para enviar a " & Me.para & vbCrLf &
                                   ". Pulse Cancel para cancelar el envío", MsgBoxStyle.YesNoCancel, "caption")
                    Case MsgBoxResult.Cancel
                        GoTo l_cancelar
                    Case MsgBoxResult.Yes
                        Me.para = Me.tb_para.Text
                    Case MsgBoxResult.No
                        Me.para = Me.para
                End Select
            End If
            Dim asunto As String = Me.tb_asunto.Text

            ' The text is split on carriage return and each piece is prefixed with "<br> "; a line
            ' feed following a carriage return stays at the start of the next piece.
            Dim num_rows_por_defecto As Integer = Me.tb_texto_por_defecto.Text.Split(vbCr).Count
            Dim texto_parte_1 As String = ""

            For s As Integer = 0 To num_rows_por_defecto - 1
                texto_parte_1 = texto_parte_1 & "<br> " & Me.tb_texto_por_defecto.Text.Split(vbCr)(s)
            Next

            Dim num_rows_libre As Integer = Me.tb_texto_libre.Text.Split(vbCr).Count

            Dim texto_parte_2 As String = ""

            For s As Integer = 0 To num_rows_libre - 1
                texto_parte_2 = texto_parte_2 & "<br> " & Me.tb_texto_libre.Text.Split(vbCr)(s)
            Next

            ' The default text and the free text are joined by a break and followed by a fixed
            ' closing line.
            Dim texto As String = texto_parte_1 & " <br> " & texto_parte_2 & " <br> Gracias, un saludo."
            Dim ListFile As New List(Of String)

            ' Only the ruta_completa value of each attachment is collected; these paths are what
            ' enviar receives.
            For Each hash As Hashtable In Me.list_adjuntos
                Dim value As String = ""
                Dim HashtableEnumerator As IDictionaryEnumerator = hash.GetEnumerator()
                While HashtableEnumerator.MoveNext()
                    Dim en As DictionaryEntry = HashtableEnumerator.Current()
                    If en.Key = "ruta_completa" Then
                        value = en.Value
                        ListFile.Add(value)
                    End If
                End While
            Next

            Dim ficheros_adjuntos As String = ""
            If ListFile.Count <> 0 Then
                For Each fich As String In ListFile
                    ' Each path is prepended, so the logged list comes out reversed: paths A then
                    ' B give "B;A;", and the trailing ";" is cut to leave "B;A". Backslashes are
                    ' doubled only in this logged text.
                    ficheros_adjuntos = fich.ToString.Replace("\", "\\") & ";" & ficheros_adjuntos
                Next
                ficheros_adjuntos = ficheros_adjuntos.Substring(0, ficheros_adjuntos.Length - 1)
            End If

            Dim correo_cc As String = ""
            If Me.list_cc.Count <> 0 Then
                For Each lis As String In list_cc
                    ' Copies are joined in the same reversed way; the joined string is only
                    ' logged, while enviar receives list_cc itself.
                    correo_cc = lis & ";" & correo_cc
                Next
                correo_cc = correo_cc.Substring(0, correo_cc.Length - 1)
            End If

            Dim dt_respuesta_email As New DataTable
            dt_respuesta_email.Columns.Add("id_list_uid")
            dt_respuesta_email.Columns.Add("id_motivo")
            dt_respuesta_email.Columns.Add("asunto")
            dt_respuesta_email.Columns.Add("texto")
            dt_respuesta_email.Columns.Add("documento")
            dt_respuesta_email.Columns.Add("para")
            dt_respuesta_email.Columns.Add("concopia")
            dt_respuesta_email.Columns.Add("adjuntos")
            dt_respuesta_email.Columns.Add("enviado")
            dt_respuesta_email.Columns.Add("e_crear")
            dt_respuesta_email.Columns.Add("f_crear")

            Dim adjuntos_enviados As New DataTable

            ' The return value is logged as enviado and counts as success only when it equals 1.
            resultado = f.enviar(cuenta_mail, pass, asunto, para, list_cc, ListFile, texto, adjuntos_enviados, 1)

            ' The log row is inserted whether or not the send succeeded, and id_motivo is taken
            ' from the combobox selection at send time.
            dt_respuesta_email.Rows.Add(Me.id_list_uid, cb_asunto.SelectedValue, asunto, texto, Me.ACCOUNTING_DOCUMENTREFNUMBER, para, correo_cc, ficheros_adjuntos, resultado, _auth_id, Now)
            f.insert_tabla(dt_respuesta_email, "lanrato_respuesta_email")

            If resultado = 1 Then
                ' Only a first notice updates the external records; a contar_avisos of 0 (no
                ' reason chosen) or of 2 and above skips it.
                If contar_avisos = 1 Then
                    guardar_en_bbdd_comunicacion_compradores()
                End If
                MsgBox("Mensaje enviado correctamente.")
                Me.Close()
            Else
                MsgBox("El mensaje no se ha enviado correctamente.")
            End If
        End If
l_cancelar:
    End Sub

    Private Sub bt_anadir_concopia_Click(sender As Object, e As EventArgs) Handles bt_anadir_concopia.Click
        Dim f As New Funciones(_permisos, _auth_id)

        Dim correo As String = Me.tb_concopia.Text
        ' Or evaluates both sides. The text needs an "@" and a "." somewhere, and then both the
        ' part before the first "@" and the part between the first and second "@" must be
        ' non-empty.
        If Not correo.Contains("@") Or Not correo.Contains(".") Then
            MsgBox("El texto introducido no tiene el formato correcto. Proceso cancelado")
            Exit Sub
        End If
        If (correo.Split("@")(0)).Length = 0 Or (correo.Split("@")(1)).Length = 0 Then
            MsgBox("El texto introducido no tiene el formato correcto. Proceso cancelado")
            Exit Sub
        End If
        ' A duplicate shows a message, but the grid below is still rebuilt, unchanged.
        If Not list_cc.Contains(correo) Then
            list_cc.Add(correo)
        Else
            MsgBox("El destinatario ya está introducido")
        End If

        ' Every label except lb_concopia is removed and the grid is rebuilt from list_cc with the
        ' same layout as on load.
        For Each control As Control In f.ObtenerControles(Of Label)(Me.tlp_concopia)
            If control.Name <> "lb_concopia" Then
                Dim etiqueta As Label = TryCast(control, Label)
                tlp_concopia.Controls.Remove(etiqueta)
            End If
        Next

        Dim conta_columna As Integer = 0
        Dim conta_fila As Integer = 1

        For Each l_cc As String In list_cc
            Dim cc_añadido As New Label
            cc_añadido = f.crear_cuadro_herramienta(4, l_cc, l_cc, conta_columna & "_" & conta_fila, 1)
            cc_añadido.BorderStyle = BorderStyle.Fixed3D
            tlp_concopia.Controls.Add(cc_añadido, conta_columna, conta_fila)
            If conta_columna = 2 Then
                conta_columna = 0
                conta_fila = conta_fila + 1
            Else
                conta_columna = conta_columna + 1
            End If
        Next
    End Sub

    Private Sub bt_anadir_adjunto_Click(sender As Object, e As EventArgs) Handles bt_anadir_adjunto.Click
        Dim f As New Funciones(_permisos, _auth_id)
        Dim openFile As OpenFileDialog = New OpenFileDialog()
        Dim hashtable As New Hashtable

        If (openFile.ShowDialog() = DialogResult.OK) Then
            ' The stored path is rebuilt from the directory and SafeFileName joined by a
            ' backslash.
            Dim direccion_file As String = IO.Path.GetDirectoryName(openFile.FileName)
            Dim file_corto As String = openFile.SafeFileName

            hashtable.Add("nombre_corto", file_corto)
            hashtable.Add("ruta_completa", direccion_file & "\" & file_corto)
            Me.list_adjuntos.Add(hashtable)

            ' Every label in the attachment grid is removed, then one label per list entry is
            ' recreated with the load layout and a fresh DoubleClick handler.
            For Each control As Control In f.ObtenerControles(Of Label)(Me.tlp_adjuntar_doc)
                Dim etiqueta As Label = TryCast(control, Label)

                tlp_adjuntar_doc.Controls.Remove(etiqueta)
            Next

            Dim conta_columna As Integer = 1
            Dim conta_fila As Integer = 0

            For Each adjunto As Hashtable In Me.list_adjuntos
                Dim adj As String = ""
                Dim HashtableEnumerator As IDictionaryEnumerator = adjunto.GetEnumerator()
                While HashtableEnumerator.MoveNext()
                    Dim en As DictionaryEntry = HashtableEnumerator.Current()
                    If en.Key = "nombre_corto" Then
                        adj = en.Value
                    End If
                End While
                Dim etiqueta As New Label
                etiqueta = f.crear_cuadro_herramienta(4, adj, adj, conta_columna & "_" & conta_fila, 1)
                etiqueta.BorderStyle = BorderStyle.Fixed3D
                AddHandler etiqueta.DoubleClick, AddressOf eliminar_adjunto
                tlp_adjuntar_doc.Controls.Add(etiqueta, conta_columna, conta_fila)
                If conta_columna = 3 Then
                    conta_columna = 1
                    conta_fila = conta_fila + 1
                Else
                    conta_columna = conta_columna + 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes every attachment whose nombre_corto equals the double-clicked label's Name and then
    ''' rebuilds the grid; when nothing matches, the list is unchanged and the grid is only redrawn.
    ''' </summary>
    Sub eliminar_adjunto(sender As Object, e As EventArgs)
        Dim f As New Funciones(_permisos, _auth_id)

        Dim etiqueta As New Label
        etiqueta = sender
        Dim a_buscar As String = etiqueta.Name

        Dim encontrado As Boolean = False
        For Each adjunto As Hashtable In Me.list_adjuntos
            Dim HashtableEnumerator As IDictionaryEnumerator = adjunto.GetEnumerator()
            While HashtableEnumerator.MoveNext()
                Dim en As DictionaryEntry = HashtableEnumerator.Current()
                If en.Key = "nombre_corto" Then
                    If a_buscar = en.Value Then
                        encontrado = True
                        Exit While
                    End If
                End If
            End While
        Next

        'DESTRUIMOS TODO
        For Each control As Control In f.ObtenerControles(Of Label)(Me.tlp_adjuntar_doc)
            Dim etiqueta_1 As Label = TryCast(control, Label)

            tlp_adjuntar_doc.Controls.Remove(etiqueta_1)
            'CONTINUAMOS
        Next
        Dim conta_columna As Integer = 1
        Dim conta_fila As Integer = 0

        ' Walking backwards lets entries be removed without skipping the next one, so several
        ' entries with the same name all go.
        For i As Integer = list_adjuntos.Count - 1 To 0 Step -1
            Dim hashtable As New Hashtable
            hashtable = list_adjuntos(i)
            If encontrado AndAlso CStr(hashtable("nombre_corto")) = a_buscar Then list_adjuntos.Remove(hashtable)
        Next

        If list_adjuntos.Count <> 0 Then
            For Each adjunto As Hashtable In Me.list_adjuntos
                Dim HashtableEnumerator As IDictionaryEnumerator = adjunto.GetEnumerator()
                While HashtableEnumerator.MoveNext()
                    Dim en As DictionaryEntry = HashtableEnumerator.Current()
                    If en.Key = "nombre_corto" Then
                        a_buscar = en.Value
                    End If
                End While
                ' a_buscar is reused here to hold each remaining attachment's short name.
                etiqueta = CType(f.crear_cuadro_herramienta(4, a_buscar, a_buscar, conta_columna & "_" & conta_fila, 1), Label)
                etiqueta.BorderStyle = BorderStyle.Fixed3D
                AddHandler etiqueta.DoubleClick, AddressOf eliminar_adjunto
                tlp_adjuntar_doc.Controls.Add(etiqueta, conta_columna, conta_fila)
                If conta_columna = 3 Then
                    conta_columna = 1
                    conta_fila = conta_fila + 1
                Else
                    conta_columna = conta_columna + 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs after a first successful notice. It builds a note from a prefix chosen by _auth_id, the
    ''' recipient's text before "@" and the current time as dd/MM/yyyy HH:mm. It then applies the
    ''' note in two configured ways and shows one summary message.
    ''' </summary>
    Private Sub guardar_en_bbdd_comunicacion_compradores()
        Dim c As New Consultas(_permisos, _auth_id)
        Dim texto_aviso As String = ""

        Dim identificativo As String = ""

        ' Two specific _auth_id values get their own prefixes, and any other id gets "FCT. ".
        If _auth_id = 11534 Then
            identificativo = "ABC. "
        ElseIf _auth_id = 7969 Then
            identificativo = "DEF. "
        Else
            identificativo = "FCT. "
        End If

        texto_aviso = identificativo & "Email a " & Me.para.ToString.Split("@")(0) & " el " & Now.ToString("dd/MM/yyyy HH:mm")

        Dim list_sql_matching As New List(Of String)
        Dim dt_matching_bills As New DataTable

        ' Configuration set 11 holds SQL templates: @texto gets the note with quotes doubled, and
        ' @id_general_index gets the ID_GENERAL_INDEX read on load.
        dt_matching_bills = c.consulta_datatable(1, "SELECT m.consulta_sql FROM lanrato_matching_bills_configuracion as m WHERE m.f_eliminar IS NULL AND m.id_matching = 11;")
        For Each row As Object In dt_matching_bills.Rows
            Dim sql As String = row("consulta_sql").ToString.Replace("@texto", texto_aviso.Replace("'", "''")).Replace("@id_general_index", ID_GENERAL_INDEX)
            list_sql_matching.Add(sql)
        Next
        Dim errores As String = ""

        For Each sql As String In list_sql_matching
            Dim resultado As Integer = c.ejecutar_update_sage(sql)
            Dim dt_updates_ejecutados As New DataTable
            dt_updates_ejecutados.Columns.Add("resultado")
            dt_updates_ejecutados.Columns.Add("sql_")
            dt_updates_ejecutados.Columns.Add("e_crear")
            dt_updates_ejecutados.Columns.Add("f_crear")

            ' Each statement is logged with its outcome, a result of 0 counting as error, and its
            ' single quotes become double quotes in the logged text.
            dt_updates_ejecutados.Rows.Add(IIf(resultado = 0, "error", "correcto"), sql.Replace("'", Chr(34)), _auth_id, Now)
            c.insert_tabla(dt_updates_ejecutados, "lanrato_matching_bills_updates_ejecutados")

            ' Failures are prepended to errores, so the final message lists the newest first.
            If resultado = 0 Then errores = IIf(resultado = 0, "error", "correcto") & "_" & sql.ToString & " - " & errores
        Next

        ' Configuration set 12 describes the QDOC edit: the folder is ruta_ficheros_historicos
        ' plus id_doc, and the file is id_doc.QDOC.
        dt_matching_bills = c.consulta_datatable(1, "SELECT m.ruta_ficheros_historicos, m.valor_inicio_fichero_qdoc, m.valor_fin_fichero_qdoc, m.campo_origen_programa FROM lanrato_matching_bills_configuracion as m WHERE m.f_eliminar IS NULL AND m.id_matching = 12;")
        For Each row As Object In dt_matching_bills.Rows
            Dim ruta As String = row("ruta_ficheros_historicos") & Me.id_doc & "\"
            Dim nombre_fichero As String = Me.id_doc & ".QDOC"
            Dim nombre_fichero_temp As String = Me.id_doc & "_.QDOC"
            ' valor_inicio_fin is the start and end markers with nothing between them, that is, an
            ' empty field; remplazar_por places campo_origen_programa, with @casar_proyecto
            ' replaced by the note, between those markers.
            Dim valor_inicio_fin As String = row("valor_inicio_fichero_qdoc") & row("valor_fin_fichero_qdoc")
            Dim remplazar_por As String = row("valor_inicio_fichero_qdoc") & row("campo_origen_programa").ToString.Replace("@casar_proyecto", texto_aviso) & row("valor_fin_fichero_qdoc")
            Try
                ' A missing file is skipped without recording an error.
                If File.Exists(ruta & nombre_fichero) Then
                    'Si existe
                    Dim lines As String() = System.IO.File.ReadAllLines(ruta & nombre_fichero)
                    Dim file_nuevo As String = ""
                    Dim reemplazada As Boolean = False

                    For Each Linea As String In lines
                        If Linea.ToString.Contains(valor_inicio_fin) Then
                            Linea = Linea.Replace(valor_inicio_fin, remplazar_por)
                            reemplazada = True
                        End If
                        ' Lines are rejoined with a carriage return only.
                        file_nuevo = file_nuevo & Linea & vbCr
                    Next

                    ' When no empty field was found, a second pass inserts the block right after
                    ' the "No contabilizado" state tag, but only when the replacement actually
                    ' contains the note.
                    If reemplazada = False Then
                        file_nuevo = ""
                        For Each Linea As String In lines
                            If Linea.ToString.Contains("<State01>No contabilizado</State01>") And remplazar_por.Contains(texto_aviso) Then
                                Linea = Linea.Replace("<State01>No contabilizado</State01>", "<State01>No contabilizado</State01><Varchar01P></Varchar01P>" & remplazar_por & "<Varchar03P></Varchar03P><Varchar04P></Varchar04P><Varchar06P></Varchar06P><State01P></State01P><State02P></State02P><Date01P></Date01P>")
                                reemplazada = True
                            End If
                            file_nuevo = file_nuevo & Linea & vbCr
                        Next
                    End If

                    'Vamos a sobreescribir el fichero con valor añadido
                    Dim SW As StreamWriter = System.IO.File.CreateText(ruta & nombre_fichero_temp)
                    ' The new content is written to a temporary id_doc_.QDOC first; the original
                    ' is deleted and replaced only after that file is fully written.
                    SW.Write(file_nuevo)
                    SW.Flush()
                    SW.Close()

                    'Eliminamos el fichero sin valor añadido
                    My.Computer.FileSystem.DeleteFile(ruta & nombre_fichero)

                    'Renombramos el fichero con valor añadido
                    My.Computer.FileSystem.RenameFile(ruta & nombre_fichero_temp, nombre_fichero)
                End If
            Catch ex As Exception
                ' Any file exception is added to errores instead of stopping the loop over
                ' configuration rows.
                errores = "error_" & ex.Message & " - " & errores
            End Try
        Next
        ' With no errors the message shows "Correcto".
        If errores.Length = 0 Then errores = "Correcto"

        MsgBox(errores)
    End Sub
End Class
