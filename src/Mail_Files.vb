Imports System.IO

''' <summary>
''' Pulls PDF, DAT and ZIP attachments from a POP3 mailbox into a preview folder and a destination
''' folder, and records each message UID and each file's MD5 hash in the database so that content is
''' not imported twice. The load handler copies the chosen account's address, password and folders
''' into fields that every mail routine shares, and the combo-box handler refreshes them. A preview
''' pass lists unseen messages and their importable files in two grids, which it rebuilds on every
''' run. The selected-download pass then reads the grid checkboxes, imports the ticked messages and
''' records the unticked ones as skipped. Both download routines end by calling the preview pass so
''' the grids show what is still pending, while other buttons filter past downloads, change the
''' mailbox password and open related forms behind permission checks.
''' </summary>
Public Class Mail_Files
    ''' <summary>
    ''' Identifier of the signed-in user; it is written into every e_crear column this form inserts
    ''' and passed to each helper object it constructs.
    ''' </summary>
    Public _auth_id As String
    ''' <summary>
    ''' Key of this session's access record; the Closed handler stamps its exit time.
    ''' </summary>
    Public _id_acceso As Int32
    ''' <summary>
    ''' Permission strings; each gated button tests membership with Contains before doing anything.
    ''' </summary>
    Public _permisos As ArrayList

    ''' <summary>
    ''' Folder where attachments are first written, hashed and renamed. File names are appended to
    ''' it directly, so the stored value must already end with a path separator.
    ''' </summary>
    Private ruta_previsualizar As String
    ''' <summary>
    ''' Folder that keeps the new files; any literal yyyy in the configured path is replaced by the
    ''' current year when the account is loaded.
    ''' </summary>
    Private ruta_destino_ficheros As String
    ''' <summary>
    ''' Mailbox address used for POP3 login and handed on to the child forms.
    ''' </summary>
    Private cuenta_mail As String
    ''' <summary>
    ''' Mailbox password used for POP3 login; it is read from the account row, and the combo handler
    ''' turns a database null into empty text.
    ''' </summary>
    Private pass As String
    ''' <summary>
    ''' Currently selected account id. The load handler fixes it to 1 and the combo handler updates
    ''' it; the password change and the child forms use it.
    ''' </summary>
    Private id_cuenta_mail_solvirel As Integer
    ''' <summary>
    ''' Single progress bar shared by the three mailbox loops; each run sets its range and places it
    ''' in column 3 of the header panel.
    ''' </summary>
    Private pg As New ProgressBar
    ''' <summary>
    ''' Progress counter, reset at the start of each run and advanced once per processed item.
    ''' </summary>
    Private cuenta_pg As Integer = 0

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Session constructor. id_acceso arrives as text and is converted implicitly to the Int32
    ''' field, so it must hold a number or the assignment throws.
    ''' </summary>
    Public Sub New(ByVal _auth_id As String, ByVal id_acceso As String, ByVal permisos As ArrayList)

        InitializeComponent()
        Me._auth_id = _auth_id
        Me._id_acceso = id_acceso
        Me._permisos = permisos
    End Sub
    ''' <summary>
    ''' Shows the password panel to users holding cambiar_pass and fills the account combo with
    ''' account 1. It then copies that account's mailbox and folder settings into the fields and
    ''' makes sure both folders exist.
    ''' </summary>
    Private Sub Mail_Files_load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim f As New Funciones(Me._permisos, Me._auth_id)


        'BLOQUEO PASSWORD
        Dim acceso_password As String = "cambiar_pass"

        If _permisos.Contains(acceso_password) Then
            tlp_password.Visible = True
        End If
        ' The handler is detached while the combo is filled and its value is set, so these
        ' programmatic changes do not trigger a second settings load; it is attached again
        ' afterwards for user selections.
        RemoveHandler cb_cuenta_mail.SelectedIndexChanged, AddressOf cb_cuenta_mail_SelectedIndexChanged
        Dim tabla_result As New DataTable
        id_cuenta_mail_solvirel = 1
        ' Only the row with the fixed account id is queried, so the combo holds at most that one
        ' account.
        tabla_result = f.consulta_datatable("SELECT id_cuenta_mail_solvirel as codigo, cuenta_mail_solvirel as nombre FROM lanrato_configuracion WHERE f_eliminar IS NULL AND id_cuenta_mail_solvirel = " & id_cuenta_mail_solvirel)

        f.cargar_combobox(cb_cuenta_mail, tabla_result)

        ' Setting value 1 picks the one queried account, and the id is then read back from the
        ' combo.
        cb_cuenta_mail.SelectedValue = 1
        id_cuenta_mail_solvirel = cb_cuenta_mail.SelectedValue
        AddHandler cb_cuenta_mail.SelectedIndexChanged, AddressOf cb_cuenta_mail_SelectedIndexChanged


        Dim tabla_datos_solvirel As New DataTable
        tabla_datos_solvirel = f.datos_cuenta_mail(id_cuenta_mail_solvirel)

        ' Each row overwrites the fields, so if several rows come back the last one wins.
        For Each fila In tabla_datos_solvirel.Rows
            cuenta_mail = fila("cuenta_mail_solvirel")
            ' ToString turns a database null password into an empty string here.
            pass = fila("password").ToString
            ' The literal yyyy in the stored path becomes the current four-digit year, so a path
            ' ending in \yyyy\ points at a yearly subfolder.
            ruta_destino_ficheros = fila("ruta_destino_ficheros").Replace("yyyy", Int(Year(Now())))
            ruta_previsualizar = fila("ruta_previsualizar")
        Next

        ' Only the minimum is fixed here; each mailbox run sets its own maximum.
        pg.Minimum = 0
        ' The path with the added backslash that Crear_directorio returns is not stored; the
        ' fields keep exactly the configured text.
        Crear_directorio(ruta_previsualizar)
        Crear_directorio(ruta_destino_ficheros)

    End Sub
    ''' <summary>
    ''' Records the session exit time and then ends the UI thread's message loop.
    ''' </summary>
    Private Sub Mail_Files_Closed(sender As Object, e As EventArgs) Handles MyBase.Closed
        Dim con As New Conexion(1)

        ' The connection is opened only when the Conexion object is not already open.
        If Not con.isOpen Then
            con.abrirConexion()
        End If

        ' Now() sits inside the SQL text, so the database server's clock supplies the exit time.
        Dim consulta As String = "UPDATE gstpr_acceso SET fecha_salida= Now() WHERE id_acceso = " & _id_acceso
        con.manipuladorDatos(consulta)
        con.cerrarConexion()
        ' ExitThread ends the message loop of the current thread and closes its windows, so
        ' closing this form also closes any forms it opened on that thread.
        Application.ExitThread()

    End Sub
    ''' <summary>
    ''' Creates the folder when it is absent (CreateDirectory also builds any missing parent
    ''' folders) and returns the path with a backslash appended.
    ''' </summary>
    Private Function Crear_directorio(ByVal ruta As String) As String

        If (Not System.IO.Directory.Exists(ruta)) Then
            System.IO.Directory.CreateDirectory(ruta)
        End If

        Return ruta & "\"
    End Function
    ''' <summary>
    ''' Imports every pending message. The literal 1 does not choose the mailbox, because login uses
    ''' the cuenta_mail and pass fields.
    ''' </summary>
    Private Sub bt_consultar_email_Click(sender As Object, e As EventArgs) Handles bt_consultar_email.Click
        Dim id_cuenta_mail As Integer = 1
        descargar_adjuntos(id_cuenta_mail)
    End Sub
    ''' <summary>
    ''' Imports every message whose UID is not yet in the downloaded-UIDs table. For each one it
    ''' records the message, saves each new PDF, DAT or ZIP attachment under a hash-prefixed name
    ''' and unpacks ZIP archives into the destination folder. A message is marked complete when at
    ''' least one attachment was new. The method ends by refreshing the preview grids and returns
    ''' the server's message count.
    ''' </summary>
    Public Function descargar_adjuntos(ByVal id_cuenta_mail As Integer)
        Dim c As New Consultas(Me._permisos, Me._auth_id)
        Dim f As New Funciones(Me._permisos, Me._auth_id)
        Dim hash_ As String
        ' A new POP3 client is made for each call, and no connection is kept between runs.
        Dim client As New OpenPop.Pop3.Pop3Client


        ' Port 995 with the SSL flag means POP3 over TLS; the server name comes from the
        ' application settings.
        client.Connect(My.Settings.Servidor_POP3, 995, True)
        client.Authenticate(cuenta_mail, pass)

        ' Only this path's length is used, as the budget for shortening attachment names.
        Dim ruta_previsualizar_importados As String = Me.ruta_destino_ficheros & "_IMPORTADOS_PREVIAMENTE_" & "\"

        ' The message count read at login becomes the return value.
        Dim last As Int32 = client.GetMessageCount
        Dim _Message As OpenPop.Mime.Message

        Dim hash_file As String = ""

        Dim collect_uids As New List(Of String)
        ' UIDs come back in message order, so index i maps to POP3 message number i+1 in the fetch
        ' below.
        collect_uids = client.GetMessageUids
        Dim lista_uids_importados As New List(Of String)
        ' The list of imported UIDs is read once before the loop, so rows inserted during this run
        ' are not re-checked.
        lista_uids_importados = c.consulta_lista_string_campo_definido("SELECT cod_list_uid FROM lanrato_uids_email_descargados", "cod_list_uid")

        ' The range ends at count-1 because the counter is incremented before it is shown. With 10
        ' messages the maximum is 9, and the guard below skips the tenth step. An empty mailbox
        ' gives 0 rather than -1.
        pg.Maximum = Math.Max(collect_uids.Count - 1, 0)

        tlp_encabezado_mail.Controls.Add(pg, 3, 0)
        pg.BringToFront()
        pg.Width = 180
        cuenta_pg = 0
        For i As Integer = 0 To (collect_uids.Count - 1)
            ' Messages already recorded are skipped without being downloaded.
            If Not lista_uids_importados.Contains(collect_uids(i)) Then
                _Message = client.GetMessage(i + 1)
                ' The sender is kept raw for the from_ column; it is also reduced by from_limpio
                ' and normalised in mode 0 for the from_limpio column.
                Dim from_ As String = _Message.Headers.From.ToString
                Dim from_limpio As String = f.normalizar_nombre_fichero(f.from_limpio(from_), 0)
                ' The send date is stored as text in yyyy-MM-dd HH:mm:ss form.
                Dim f_mail As String = _Message.Headers.DateSent.ToString("yyyy-MM-dd HH:mm:ss")

                Dim dt_descargados As New DataTable

                dt_descargados.Columns.Add("cod_list_uid")
                dt_descargados.Columns.Add("from_")
                dt_descargados.Columns.Add("from_limpio")
                dt_descargados.Columns.Add("f_mail")
                dt_descargados.Columns.Add("is_completo")
                dt_descargados.Columns.Add("e_crear")
                dt_descargados.Columns.Add("f_crear")

                ' The message row is inserted with is_completo 0 before any attachment is handled.
                ' The UID therefore counts as imported even when no attachment is saved or
                ' processing stops partway.
                dt_descargados.Rows.Add(collect_uids(i), from_, from_limpio, f_mail, 0, _auth_id, Now)

                ' The result of insert_tabla is kept as the message key and stored with every file
                ' row of this message.
                Dim id_list_uid = f.insert_tabla(dt_descargados, "lanrato_uids_email_descargados")
                Dim contador_descargados As Integer = 0
                ' Each part that FindAllAttachments returns is handled on its own; parts with
                ' other extensions fall through untouched.
                For Each attachment As OpenPop.Mime.MessagePart In _Message.FindAllAttachments()

                    Dim from As String = from_
                    ' Asterisks become underscores, the name is normalised in mode 1, and
                    ' GetFileName drops any directory part.
                    Dim nombre_adjunto As String = Path.GetFileName(f.normalizar_nombre_fichero(attachment.FileName.Replace("*", "_"), 1))

                    ' The extension test is case-sensitive: .pdf and .PDF pass, but .Pdf, .DAT or
                    ' .ZIP do not.
                    If attachment.FileName.EndsWith(".pdf") Or attachment.FileName.EndsWith(".dat") Or attachment.FileName.EndsWith(".PDF") Or attachment.FileName.EndsWith(".zip") Then

                        Dim lonitud_ruta = ruta_previsualizar_importados.Length
                        Dim longitud_fichero = nombre_adjunto.Length
                        Dim longitud_disponible As Int32 = 255 - lonitud_ruta
                        ' Names are shortened so that path plus name stays within 255 characters,
                        ' and the last four characters (the extension) are kept. Example: a
                        ' 60-character path and a 220-character name total 280, so 195 characters
                        ' are available; the first 191 characters plus .pdf give a 195-character
                        ' name.
                        If (longitud_fichero + lonitud_ruta) > 255 Then
                            nombre_adjunto = nombre_adjunto.Substring(0, (longitud_disponible - 4)) & nombre_adjunto.Substring(longitud_fichero - 4, 4)
                        End If
                        ' The attachment is first written under its plain name in the preview
                        ' folder so that it can be hashed from disk.
                        System.IO.File.WriteAllBytes(Me.ruta_previsualizar & nombre_adjunto, attachment.Body)


                        ' The MD5 of the saved file identifies the content whatever the file is
                        ' called.
                        hash_ = f.CreateMD5Sum(Me.ruta_previsualizar & nombre_adjunto)


                        ' If a hash-named copy already exists, the same content is already in the
                        ' preview folder and the plain copy is deleted; otherwise the plain copy
                        ' is renamed to hash_name.
                        If Not System.IO.File.Exists(Me.ruta_previsualizar & hash_ & "_" & nombre_adjunto) Then
                            Rename(Me.ruta_previsualizar & nombre_adjunto, Me.ruta_previsualizar & hash_ & "_" & nombre_adjunto)
                        Else
                            System.IO.File.Delete(Me.ruta_previsualizar & nombre_adjunto)
                        End If
                        ' From here on the name carries the hash prefix, so a name X becomes
                        ' <hash>_X in the destination folder and in the database.
                        nombre_adjunto = hash_ & "_" & nombre_adjunto

                        ' A hash that existe_lanrato reports as known is neither written nor
                        ' recorded, and the counter stays the same.
                        If Not f.existe_lanrato(hash_) Then
                            ' The destination copy is written from the attachment body in memory,
                            ' not copied from the preview file.
                            System.IO.File.WriteAllBytes(ruta_destino_ficheros & nombre_adjunto, attachment.Body)

                            Dim dt_files As New DataTable

                            dt_files.Columns.Add("hash_file")
                            dt_files.Columns.Add("id_list_uid")
                            dt_files.Columns.Add("nombre_file")
                            dt_files.Columns.Add("e_crear")
                            dt_files.Columns.Add("f_crear")

                            dt_files.Rows.Add(hash_, id_list_uid, nombre_adjunto, _auth_id, Now)
                            f.insert_tabla(dt_files, "lanrato_uids_email_hash_files")

                            ' Only attachments saved here count towards marking the message
                            ' complete; unpacked zip entries do not.
                            contador_descargados = contador_descargados + 1
                            hash_ = ""

                        End If

                        ' A ZIP attachment is unpacked by reading the archive back from its
                        ' hash-named path in the destination folder.
                        If attachment.FileName.EndsWith(".zip") Then
                            Dim zip As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(IO.File.OpenRead(ruta_destino_ficheros & nombre_adjunto))
                            Dim Entry As ICSharpCode.SharpZipLib.Zip.ZipEntry

                            Do
                                Entry = zip.GetNextEntry
                                If Entry Is Nothing Then Exit Do
                                ' Each entry name gets a sender prefix. GetFileName then keeps
                                ' only the text after the last separator, so for an entry such as
                                ' docs/a.pdf the result is a.pdf and the prefix is dropped along
                                ' with the folder.
                                Dim nombre_entrada As String = "From (" & from & ")_" & Entry.Name
                                Dim name As String = f.normalizar_nombre_fichero(Path.GetFileName(nombre_entrada), 1)

                                Dim Filename As String = ruta_destino_ficheros & name

                                Dim archivo As IO.FileStream
                                Dim archivo_completo As IO.FileStream

                                ' Both copies are created together. On a missing folder the catch
                                ' creates the destination file's folder and tries once more.
                                Try
                                    archivo = IO.File.Create(Me.ruta_previsualizar & name)
                                    archivo_completo = IO.File.Create(Filename)
                                Catch de As DirectoryNotFoundException
                                    IO.Directory.CreateDirectory(Path.GetDirectoryName(Filename))
                                    archivo = IO.File.Create(Me.ruta_previsualizar & name)
                                    archivo_completo = IO.File.Create(Filename)
                                End Try

                                ' A VB array with upper bound 2048 holds 2049 bytes. Each read
                                ' goes into both files until Read returns 0 at the end of the
                                ' entry.
                                Dim Buffer(2048) As Byte
                                Dim Size As Int32
                                Do
                                    Size = zip.Read(Buffer, 0, Buffer.Length)
                                    If Size <= 0 Then Exit Do
                                    archivo.Write(Buffer, 0, Size)
                                    archivo_completo.Write(Buffer, 0, Size)
                                Loop
                                archivo.Close()
                                archivo_completo.Close()
                                ' The whole entry is hashed once it is written and closed.
                                hash_file = f.CreateMD5Sum(Me.ruta_previsualizar & name)
                                ' The preview copy exists only to be hashed and is removed at
                                ' once; the destination copy stays even when its hash is already
                                ' known.
                                System.IO.File.Delete(Me.ruta_previsualizar & name)

                                ' Entry rows reuse the message key, which links unpacked files to
                                ' the message that carried the archive.
                                If Not f.existe_lanrato(hash_file) Then
                                    Dim dt_files_zip As New DataTable

                                    dt_files_zip.Columns.Add("hash_file")
                                    dt_files_zip.Columns.Add("id_list_uid")
                                    dt_files_zip.Columns.Add("nombre_file")
                                    dt_files_zip.Columns.Add("e_crear")
                                    dt_files_zip.Columns.Add("f_crear")

                                    dt_files_zip.Rows.Add(hash_file, id_list_uid, name, _auth_id, Now)
                                    f.insert_tabla(dt_files_zip, "lanrato_uids_email_hash_files")
                                End If
                            Loop
                            zip.Close()

                        End If
                    End If

                Next

                ' is_completo becomes 1 only when at least one new attachment was saved; a message
                ' whose files were all already known stays at 0.
                If contador_descargados > 0 Then
                    id_list_uid = f.ejecutar_update("UPDATE lanrato_uids_email_descargados SET is_completo = 1 WHERE id_list_uid = " & id_list_uid)

                End If


            End If
            ' Progress advances for every server message, imported or skipped.
            cuenta_pg = cuenta_pg + 1
            ' DoEvents lets the form repaint and handle input during this long synchronous loop,
            ' so button clicks can run other handlers mid-import.
            Application.DoEvents()
            If cuenta_pg <= pg.Maximum Then
                pg.Value = cuenta_pg

            End If
            Me.Controls.Remove(pg)
        Next

        client.Disconnect()
        ' The refresh opens its own POP3 connection and rebuilds both grids from the messages that
        ' remain unrecorded.
        listar_correos_sin_descargar()
        ' There is no declared return type, so callers receive the message count as Object.
        Return last
    End Function

    ''' <summary>
    ''' Unpacks one fixed archive in the destination folder into that same folder. GetFileName
    ''' flattens the entry paths, and File.Create overwrites any file of the same name.
    ''' </summary>
    Public Sub descomprimir_zip()
        Dim filezip As String = "From (facturacion.noreply@proveedor.example)_00010000037168001770.zip"

        Dim zip As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(IO.File.OpenRead(ruta_destino_ficheros & filezip))
        Dim Entry As ICSharpCode.SharpZipLib.Zip.ZipEntry
        Do
            Entry = zip.GetNextEntry
            If Entry Is Nothing Then Exit Do
            Dim Filename As String = ruta_destino_ficheros & Path.GetFileName(Entry.Name)
            Dim archivo As IO.FileStream
            Try
                archivo = IO.File.Create(Filename)
            Catch de As DirectoryNotFoundException
                IO.Directory.CreateDirectory(Path.GetDirectoryName(Filename))
                archivo = IO.File.Create(Filename)
            End Try
            Dim Buffer(2048) As Byte
            Dim Size As Int32
            Do
                Size = zip.Read(Buffer, 0, Buffer.Length)
                If Size <= 0 Then Exit Do
                archivo.Write(Buffer, 0, Size)
            Loop
            archivo.Close()
        Loop
        zip.Close()
    End Sub
    ''' <summary>
    ''' Hashes every file in a fixed local folder and records each hash the file-hash table does not
    ''' yet hold, without linking it to any message.
    ''' </summary>
    Public Sub recuperar_hash_servidor_ruta_cpu()
        Dim c As New Consultas(Me._permisos, Me._auth_id)
        Dim f As New Funciones(Me._permisos, Me._auth_id)

        Dim ruta As String = "C:\Users\usuario.ejemplo\Downloads\"

        Dim files() As String
        files = IO.Directory.GetFiles(ruta)

        Dim hash_file As String
        Dim lista_hash_1 As New List(Of String)
        ' Known hashes are read once before the scan and compared in memory.
        lista_hash_1 = c.consulta_lista_string_campo_definido("SELECT hash_file FROM lanrato_uids_email_hash_files", "hash_file")

        For Each tmp In files
            Dim info As New IO.FileInfo(tmp)
            ' The hash is taken from the file as it is on disk; the row stores only the bare file
            ' name.
            hash_file = f.CreateMD5Sum(ruta & info.Name)

            If Not lista_hash_1.Contains(hash_file) Then
                Dim dt As New DataTable

                dt.Columns.Add("hash_file")
                dt.Columns.Add("nombre_file")
                dt.Columns.Add("e_crear")
                dt.Columns.Add("f_crear")
                dt.Rows.Add(hash_file, info.Name, _auth_id, Now)
                f.insert_tabla(dt, "lanrato_uids_email_hash_files")
            End If

        Next

    End Sub

    ''' <summary>
    ''' Preview pass. For each server message not found in the downloaded or skipped tables, it
    ''' counts the attachments and writes hash-named preview copies of PDF and DAT files. It then
    ''' shows one row per message and one per file in freshly built grids with an importar checkbox
    ''' column. No database rows are written, and it returns the server message count.
    ''' </summary>
    Public Function listar_correos_sin_descargar()
        Dim c As New Consultas(Me._permisos, Me._auth_id)
        Dim f As New Funciones(Me._permisos, Me._auth_id)
        Dim hash_ As String
        Dim client As New OpenPop.Pop3.Pop3Client


        client.Connect(My.Settings.Servidor_POP3, 995, True)
        client.Authenticate(cuenta_mail, pass)

        Dim ruta_previsualizar_importados As String = Me.ruta_destino_ficheros & "_IMPORTADOS_PREVIAMENTE_" & "\"

        Dim last As Int32 = client.GetMessageCount
        Dim _Message As OpenPop.Mime.Message

        Dim collect_uids As New List(Of String)
        collect_uids = client.GetMessageUids
        Dim lista_uids_importados As New List(Of String)
        lista_uids_importados = c.consulta_lista_string_campo_definido("SELECT cod_list_uid FROM lanrato_uids_email_descargados", "cod_list_uid")

        Dim lista_uids_no_importados As New List(Of String)
        ' Messages the user chose not to import are hidden from the preview as well.
        lista_uids_no_importados = c.consulta_lista_string_campo_definido("SELECT cod_list_uid FROM lanrato_uids_email_no_descargados", "cod_list_uid")

        Dim dt_correos As New DataTable
        dt_correos.Columns.Add("cod_list_uid")
        dt_correos.Columns.Add("from_")
        dt_correos.Columns.Add("f_mail")
        dt_correos.Columns.Add("total_ficheros_adjuntos")
        dt_correos.Columns.Add("ficheros_importables")

        Dim dt_ficheros As New DataTable
        dt_ficheros.Columns.Add("cod_list_uid")
        dt_ficheros.Columns.Add("hash_file")
        dt_ficheros.Columns.Add("from_")
        dt_ficheros.Columns.Add("nombre_file")

        ' This uses the same range rule as the download routine: one step per server message, and
        ' 0 when the mailbox is empty.
        pg.Maximum = Math.Max(collect_uids.Count - 1, 0)

        tlp_encabezado_mail.Controls.Add(pg, 3, 0)
        pg.BringToFront()
        pg.Width = 180
        cuenta_pg = 0
        For i As Integer = 0 To (collect_uids.Count - 1)
            ' Or evaluates both Contains calls, and a match in either list skips the message.
            If Not (lista_uids_importados.Contains(collect_uids(i)) Or lista_uids_no_importados.Contains(collect_uids(i))) Then
                _Message = client.GetMessage(i + 1)
                Dim from_ As String = _Message.Headers.From.ToString
                Dim from_limpio As String = f.normalizar_nombre_fichero(f.from_limpio(from_), 0)
                Dim f_mail As String = _Message.Headers.DateSent.ToString("yyyy-MM-dd HH:mm:ss")
                ' Two counters are kept per message: every attachment, and only the PDF and DAT
                ' ones.
                Dim contador_adjuntos As Integer = 0
                Dim contador_adjuntos_importables As Integer = 0

                For Each attachment As OpenPop.Mime.MessagePart In _Message.FindAllAttachments()
                    contador_adjuntos = contador_adjuntos + 1

                    ' Only .pdf, .dat and .PDF count as importable here; ZIP attachments count
                    ' towards the total but are not listed as files.
                    If attachment.FileName.EndsWith(".pdf") Or attachment.FileName.EndsWith(".dat") Or attachment.FileName.EndsWith(".PDF") Then
                        contador_adjuntos_importables = contador_adjuntos_importables + 1
                    End If

                    Dim nombre_adjunto As String = Path.GetFileName(f.normalizar_nombre_fichero(attachment.FileName.Replace("*", "_"), 1))

                    ' The same 255-character shortening as in the download routines, so the
                    ' preview name matches the name a download would produce.
                    Dim lonitud_ruta = ruta_previsualizar_importados.Length
                    Dim longitud_fichero = nombre_adjunto.Length
                    Dim longitud_disponible As Int32 = 255 - lonitud_ruta
                    If (longitud_fichero + lonitud_ruta) > 255 Then
                        nombre_adjunto = nombre_adjunto.Substring(0, (longitud_disponible - 4)) & nombre_adjunto.Substring(longitud_fichero - 4, 4)
                    End If

                    ' This test runs on the shortened name, which still ends in the original
                    ' extension because shortening keeps the last four characters.
                    If nombre_adjunto.EndsWith(".pdf") Or nombre_adjunto.EndsWith(".dat") Or nombre_adjunto.EndsWith(".PDF") Then
                        System.IO.File.WriteAllBytes(Me.ruta_previsualizar & nombre_adjunto, attachment.Body)

                        hash_ = f.CreateMD5Sum(Me.ruta_previsualizar & nombre_adjunto)


                        ' Same rule as the download: an existing hash-named copy means the plain
                        ' copy is deleted, otherwise it is renamed.
                        If Not System.IO.File.Exists(Me.ruta_previsualizar & hash_ & "_" & nombre_adjunto) Then
                            Rename(Me.ruta_previsualizar & nombre_adjunto, Me.ruta_previsualizar & hash_ & "_" & nombre_adjunto)
                        Else
                            System.IO.File.Delete(Me.ruta_previsualizar & nombre_adjunto)
                        End If
                        nombre_adjunto = hash_ & "_" & nombre_adjunto
                        ' Each file row carries its message UID so it can be traced back to its
                        ' message.
                        dt_ficheros.Rows.Add(collect_uids(i), hash_, from_, nombre_adjunto)
                        hash_ = ""
                    End If
                Next

                ' Messages are listed even when they have no importable attachment, and the two
                ' counts show this.
                dt_correos.Rows.Add(collect_uids(i), from_, f_mail, contador_adjuntos, contador_adjuntos_importables)

            End If
            cuenta_pg = cuenta_pg + 1
            Application.DoEvents()
            If cuenta_pg <= pg.Maximum Then
                pg.Value = cuenta_pg

            End If
        Next

        ' The "selected" text boxes start at the totals; the email grid's click handlers, wired in
        ' formato_dtg, take over from there.
        Dim contador_correos_sin_descargar As Int32 = dt_correos.Rows.Count
        Dim contador_ficheros_para_descargar As Int32 = dt_ficheros.Rows.Count
        tb_contador_email.Text = contador_correos_sin_descargar
        tb_ficheros_para_descargar.Text = contador_ficheros_para_descargar
        tb_email_seleccionados.Text = contador_correos_sin_descargar
        tb_ficheros_seleccionados.Text = contador_ficheros_para_descargar

        ' A new grid replaces the old one on every refresh. The panel is found by name, the grid
        ' named dtg_email is removed, and the new one goes into column 0, row 1.
        Dim dtg_email = New DataGridView()
        dtg_email = f.crear_dtg("dtg_email")

        Dim tlp_email As New TableLayoutPanel
        For Each ctrl As Control In f.ObtenerControles(Of TableLayoutPanel)(Me)
            If ctrl.Name = "tlp_email" Then
                tlp_email = CType(ctrl, TableLayoutPanel)
                Exit For
            End If
        Next

        ' Only the first grid with the expected name is removed before the replacement is added.
        For Each ctrl As Control In f.ObtenerControles(Of DataGridView)(tlp_email)
            If ctrl.Name = "dtg_email" Then
                Dim control_incorrectos As New DataGridView
                control_incorrectos = CType(ctrl, DataGridView)

                tlp_email.Controls.Remove(control_incorrectos)
                control_incorrectos = Nothing
                Exit For
            End If
        Next
        tlp_email.Controls.Add(dtg_email, 0, 1)
        tlp_email.SetColumnSpan(dtg_email, 1)
        tlp_email.SetRowSpan(dtg_email, 1)

        ' The file grid is replaced in the same way inside the panel named tlp_files.
        Dim dtg_ficheros = New DataGridView()
        dtg_ficheros = f.crear_dtg("dtg_ficheros")

        Dim tlp_files As New TableLayoutPanel
        For Each ctrl As Control In f.ObtenerControles(Of TableLayoutPanel)(Me)
            If ctrl.Name = "tlp_files" Then
                tlp_files = CType(ctrl, TableLayoutPanel)
                Exit For
            End If
        Next

        For Each ctrl As Control In f.ObtenerControles(Of DataGridView)(tlp_files)
            If ctrl.Name = "dtg_ficheros" Then
                Dim control_incorrectos As New DataGridView
                control_incorrectos = CType(ctrl, DataGridView)

                tlp_files.Controls.Remove(control_incorrectos)
                control_incorrectos = Nothing
                Exit For
            End If
        Next

        tlp_files.Controls.Add(dtg_ficheros, 0, 1)
        tlp_files.SetColumnSpan(dtg_ficheros, 1)
        tlp_files.SetRowSpan(dtg_ficheros, 1)

        ' Handlers are attached before DataSource is set so that the DataBindingComplete handlers
        ' run for this binding.
        formato_dtg(1, dtg_email)

        Dim bs_dt As New BindingSource
        bs_dt.DataSource = dt_correos
        dtg_email.DataSource = bs_dt
        ' Adds the checkbox column named importar, which the selected-download routine reads
        ' later.
        f.crear_dtg_checkcolum(dtg_email, "importar", 1)

        formato_dtg(2, dtg_ficheros)
        Dim bs_dtg_ficheros As New BindingSource
        bs_dtg_ficheros.DataSource = dt_ficheros
        dtg_ficheros.DataSource = bs_dtg_ficheros
        f.crear_dtg_checkcolum(dtg_ficheros, "importar", 1)
        client.Disconnect()
        ' Takes the progress bar out of the header panel it was placed in.
        tlp_encabezado_mail.Controls.Remove(pg)
        Return last
    End Function

    Private Sub bt_previsualizar_Click(sender As Object, e As EventArgs) Handles bt_previsualizar.Click
        listar_correos_sin_descargar()


    End Sub

    ''' <summary>
    ''' Wires shared grid behaviour: id 1 is the message grid and id 2 the file grid, while any
    ''' other id gets only the sizing settings. A Formatos_dtg object is created on each call and
    ''' given the account id selected at that moment.
    ''' </summary>
    Public Sub formato_dtg(ByVal id_ As Int32, ByVal dtg As DataGridView)
        Dim fdtg As New Formatos_dtg(Me._permisos, Me._auth_id, id_cuenta_mail_solvirel)
        dtg.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        dtg.AllowUserToAddRows = False
        Select Case id_
            Case 1
                ' Handlers attached to the same event run in the order they were added.
                AddHandler dtg.DataBindingComplete, AddressOf fdtg.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf fdtg.dgv_DataBindingComplete_ocultar_id
                AddHandler dtg.CellClick, AddressOf fdtg.dgv_seleccionar_files
                AddHandler dtg.CellClick, AddressOf fdtg.crear_dtg_checkcolum
                AddHandler dtg.CellClick, AddressOf fdtg.contar_seleccioados

            Case 2
                AddHandler dtg.DataBindingComplete, AddressOf fdtg.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf fdtg.dgv_DataBindingComplete_ocultar_id
                AddHandler dtg.CellClick, AddressOf fdtg.dgv_ver_documento


        End Select
    End Sub

    ''' <summary>
    ''' Toggles the new-password box and its confirm button separately, each flipping its own
    ''' current visibility.
    ''' </summary>
    Private Sub bt_cambiar_pass_Click(sender As Object, e As EventArgs) Handles bt_cambiar_pass.Click

        If tb_new_pass.Visible = True Then
            tb_new_pass.Visible = False
        Else
            tb_new_pass.Visible = True
        End If
        If bt_new_pass.Visible = True Then
            bt_new_pass.Visible = False
        Else
            bt_new_pass.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Rejects passwords shorter than 8 characters, finds the active password row for the current
    ''' account and writes the new value through update_insert_select_tabla. The input is hidden
    ''' again on success.
    ''' </summary>
    Public Sub cambiar_pass_facturacion(ByVal sender As Object, ByVal e As EventArgs) Handles bt_new_pass.Click

        Dim f As New Funciones(Me._permisos, Me._auth_id)

        If tb_new_pass.Text.Length <= 7 Then
            MsgBox("La contraseña debe tener al menos 8 caracteres")
            Exit Sub
        End If

        Dim tabla_actualizacion As New DataTable
        Dim id_pass_a_cambiar As Integer = -1

        ' The lookup result is assigned to an Integer, and a result of -1 is taken to mean there
        ' is no password row to change.
        id_pass_a_cambiar = f.consulta_string("SELECT id_password FROM lanrato_password WHERE f_eliminar IS NULL AND id_cuenta_mail_solvirel = " & id_cuenta_mail_solvirel, "id_password")
        If id_pass_a_cambiar = -1 Then
            MsgBox("No hay contraseña que cambiar")
            Exit Sub
        End If

        tabla_actualizacion.Columns.Add("password")
        tabla_actualizacion.Columns.Add("id_cuenta_mail_solvirel")
        tabla_actualizacion.Columns.Add("e_crear")
        tabla_actualizacion.Columns.Add("f_crear")

        ' The row holds the new text, the account id and the creating user and time; it is applied
        ' to the row found above.
        tabla_actualizacion.Rows.Add(tb_new_pass.Text, id_cuenta_mail_solvirel, _auth_id, Now)

        Dim result As String = f.update_insert_select_tabla(tabla_actualizacion, "lanrato_password", "id_password", id_pass_a_cambiar)

        ' An empty string result is treated as failure, and the input stays visible.
        If result = "" Then
            MsgBox("No se ha podido cambiar la contraseña")
            Exit Sub
        Else
            tb_new_pass.Visible = False
            bt_new_pass.Visible = False
            MsgBox("Contraseña modificada")

        End If

    End Sub
    ''' <summary>
    ''' Reloads the mailbox address, password and folders when the user picks another account,
    ''' turning a null password into empty text. Unlike the load handler, it does not create the
    ''' folders.
    ''' </summary>
    Private Sub cb_cuenta_mail_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_cuenta_mail.SelectedIndexChanged
        Dim f As New Funciones(_permisos, _auth_id)
        id_cuenta_mail_solvirel = cb_cuenta_mail.SelectedValue

        Dim tabla_datos_solvirel As New DataTable
        tabla_datos_solvirel = f.datos_cuenta_mail(id_cuenta_mail_solvirel)

        For Each fila In tabla_datos_solvirel.Rows
            cuenta_mail = fila("cuenta_mail_solvirel")
            pass = IIf(IsDBNull(fila("password")), "", fila("password"))
            ruta_destino_ficheros = fila("ruta_destino_ficheros").Replace("yyyy", Int(Year(Now())))
            ruta_previsualizar = fila("ruta_previsualizar")
        Next
    End Sub

    ''' <summary>
    ''' Requires acceso_devolucion_facturas and exactly one selected row in the file grid. It copies
    ''' that row, column by column, as text into a one-row table and opens an Email form with it and
    ''' the current mailbox credentials.
    ''' </summary>
    Private Sub bt_devolver_factura_Click(sender As Object, e As EventArgs) Handles bt_devolver_factura.Click

        Dim acceso_devolucion_facturas As String = "acceso_devolucion_facturas"

        If Not _permisos.Contains(acceso_devolucion_facturas) Then
            MsgBox("No tienes permiso para acceder a devolución de facturas")
        Else
            Dim f As New Funciones(_permisos, _auth_id)

            Dim dtg As New DataGridView
            Dim tlp_files As New TableLayoutPanel
            For Each ctrl As Control In f.ObtenerControles(Of TableLayoutPanel)(Me)
                If ctrl.Name = "tlp_files" Then
                    tlp_files = CType(ctrl, TableLayoutPanel)
                    Exit For
                End If
            Next

            ' The grid is found by name inside the panel named tlp_files; if it is not found, the
            ' empty grid created above has no selection and the process is cancelled.
            For Each ctrl As Control In f.ObtenerControles(Of DataGridView)(tlp_files)
                If ctrl.Name = "dtg_ficheros" Then

                    dtg = CType(ctrl, DataGridView)
                    Exit For
                End If
            Next
            ' Zero or several selected rows cancel the process with a message.
            If dtg.SelectedRows.Count = 1 Then

                For Each row As DataGridViewRow In dtg.SelectedRows

                    Dim dt_factura_devuelta As New DataTable

                    ' The table columns mirror the grid's column names, including the checkbox
                    ' column, so the whole row is passed on.
                    For Each c As DataGridViewColumn In dtg.Columns
                        dt_factura_devuelta.Columns.Add(c.Name)
                    Next

                    Dim dr As DataRow = dt_factura_devuelta.NewRow()
                    For i As Integer = 0 To dtg.ColumnCount - 1
                        ' ToString is applied to each cell value, so every column is carried as
                        ' text.
                        dr(i) = row.Cells(i).Value.ToString

                    Next

                    dt_factura_devuelta.Rows.Add(dr)

                    If dt_factura_devuelta.Rows.Count = 0 Then
                        MsgBox("El correo seleccionado no tiene codigo disponible. Proceso cancelado")
                        Exit Sub
                    End If
                    Dim frm_email = New Email With {.dt_factura_devuelta = dt_factura_devuelta, .cuenta_mail = cuenta_mail, .pass = pass, .id_cuenta_mail_solvirel = id_cuenta_mail_solvirel, ._auth_id = _auth_id}
                    frm_email.Show()
                Next
            Else
                MsgBox("Solo puede responder a un correo. Proceso cancelado")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the filter inputs, and the two date pickers are reset through ResetText.
    ''' </summary>
    Private Sub bt_limpiar_Click(sender As Object, e As EventArgs) Handles bt_limpiar.Click
        tb_from.ResetText()
        tb_nombrefichero.ResetText()
        tb_acountingdocument.ResetText()
        dtp_f_mail.ResetText()
        dtp_f_descarga.ResetText()
    End Sub

    ''' <summary>
    ''' Searches stored downloads with the text filters and shows messages (mode M) and files (mode
    ''' F) in rebuilt grids. The date values passed are always empty strings, so the date pickers do
    ''' not narrow the search.
    ''' </summary>
    Private Sub bt_filtrar_Click(sender As Object, e As EventArgs) Handles bt_filtrar.Click
        Dim f As New Funciones(_permisos, _auth_id)
        Dim dt_result_email As New DataTable
        Dim dt_result_file As New DataTable

        Dim from_ As String = IIf(tb_from.TextLength > 0, tb_from.Text, "")

        Dim f_mail As String = ""
        Dim f_crear As String = ""
        Dim filename As String = IIf(tb_nombrefichero.TextLength > 0, tb_nombrefichero.Text, "")
        Dim acountingdocument As String = IIf(tb_acountingdocument.TextLength > 0, tb_acountingdocument.Text, "")
        ' The same filter values are sent twice; only the final mode letter changes the result
        ' set.
        dt_result_email = f.buscar_mail(from_, f_mail, f_crear, filename, acountingdocument, "M")
        dt_result_file = f.buscar_mail(from_, f_mail, f_crear, filename, acountingdocument, "F")

        Dim contador_correos_sin_descargar As Int32 = dt_result_email.Rows.Count
        Dim contador_ficheros_para_descargar As Int32 = dt_result_file.Rows.Count
        tb_contador_email.Text = contador_correos_sin_descargar
        tb_ficheros_para_descargar.Text = contador_ficheros_para_descargar
        tb_email_seleccionados.Text = contador_correos_sin_descargar
        tb_ficheros_seleccionados.Text = contador_ficheros_para_descargar

        ' The grids are replaced in the same way as in the preview pass.
        Dim dtg_email = New DataGridView()
        dtg_email = f.crear_dtg("dtg_email")

        Dim tlp_email As New TableLayoutPanel
        For Each ctrl As Control In f.ObtenerControles(Of TableLayoutPanel)(Me)
            If ctrl.Name = "tlp_email" Then
                tlp_email = CType(ctrl, TableLayoutPanel)
                Exit For
            End If
        Next

        For Each ctrl As Control In f.ObtenerControles(Of DataGridView)(tlp_email)
            If ctrl.Name = "dtg_email" Then
                Dim control_incorrectos As New DataGridView
                control_incorrectos = CType(ctrl, DataGridView)

                tlp_email.Controls.Remove(control_incorrectos)
                control_incorrectos = Nothing
                Exit For
            End If
        Next
        tlp_email.Controls.Add(dtg_email, 0, 1)
        tlp_email.SetColumnSpan(dtg_email, 1)
        tlp_email.SetRowSpan(dtg_email, 1)

        Dim dtg_ficheros = New DataGridView()
        dtg_ficheros = f.crear_dtg("dtg_ficheros")

        Dim tlp_files As New TableLayoutPanel
        For Each ctrl As Control In f.ObtenerControles(Of TableLayoutPanel)(Me)
            If ctrl.Name = "tlp_files" Then
                tlp_files = CType(ctrl, TableLayoutPanel)
                Exit For
            End If
        Next

        For Each ctrl As Control In f.ObtenerControles(Of DataGridView)(tlp_files)
            If ctrl.Name = "dtg_ficheros" Then
                Dim control_incorrectos As New DataGridView
                control_incorrectos = CType(ctrl, DataGridView)

                tlp_files.Controls.Remove(control_incorrectos)
                control_incorrectos = Nothing
                Exit For
            End If
        Next

        tlp_files.Controls.Add(dtg_ficheros, 0, 1)
        tlp_files.SetColumnSpan(dtg_ficheros, 1)
        tlp_files.SetRowSpan(dtg_ficheros, 1)

        ' Unlike the preview, no importar column is added to these grids.
        formato_dtg(1, dtg_email)

        Dim bs_dt As New BindingSource
        bs_dt.DataSource = dt_result_email
        dtg_email.DataSource = bs_dt

        formato_dtg(2, dtg_ficheros)
        Dim bs_dtg_ficheros As New BindingSource
        bs_dtg_ficheros.DataSource = dt_result_file
        dtg_ficheros.DataSource = bs_dtg_ficheros

    End Sub

    ''' <summary>
    ''' Asks for a sender address and writes it, both raw and reduced by from_limpio, over the
    ''' sender columns of every selected message row. Each row is updated through
    ''' update_insert_select_tabla keyed on id_list_uid.
    ''' </summary>
    Private Sub bt_carga_manual_Click(sender As Object, e As EventArgs) Handles bt_carga_manual.Click
        Dim f As New Funciones(Me._permisos, Me._auth_id)
        Dim from As String = InputBox("Introduce el correo original que deseas guardar en la base de datos.")

        ' Cancelling the input box returns an empty string, so the length test also covers cancel;
        ' text without @ is rejected too.
        If from.Length = 0 Or Not from.Contains("@") Then
            MsgBox("No hay datos que modificar")
        Else
            Dim from_limpio As String = f.from_limpio(from)

            Dim tlp_email As New TableLayoutPanel
            For Each ctrl As Control In f.ObtenerControles(Of TableLayoutPanel)(Me)
                If ctrl.Name = "tlp_email" Then
                    tlp_email = CType(ctrl, TableLayoutPanel)
                    Exit For
                End If
            Next
            Dim dtg_email = New DataGridView()
            For Each ctrl As Control In f.ObtenerControles(Of DataGridView)(tlp_email)
                If ctrl.Name = "dtg_email" Then
                    dtg_email = CType(ctrl, DataGridView)
                    Exit For
                End If
            Next
            ' Nothing is changed unless at least one row of the email grid is selected.
            If dtg_email.SelectedRows.Count = 0 Then
                MsgBox("No hay datos que modificar")
                Exit Sub
            Else

                Dim list_uid As Int32
                Dim contador_modificados As Int32 = 0
                For Each row As DataGridViewRow In dtg_email.SelectedRows

                    ' The grid must contain a column named id_list_uid, or the Cells lookup
                    ' throws.
                    list_uid = row.Cells("id_list_uid").Value
                    Dim dt_insert As New DataTable

                    dt_insert.Columns.Add("from_")
                    dt_insert.Columns.Add("from_limpio")
                    dt_insert.Columns.Add("e_crear")
                    dt_insert.Columns.Add("f_crear")

                    dt_insert.Rows.Add(from, from_limpio, Me._auth_id, Now)

                    ' Each selected row is counted whatever the update returns.
                    list_uid = f.update_insert_select_tabla(dt_insert, "lanrato_uids_email_descargados", "id_list_uid", list_uid)
                    contador_modificados = contador_modificados + 1
                Next
                If contador_modificados > 0 Then
                    MsgBox("Se han modificado " & contador_modificados & " remitentes de correo")
                Else
                    MsgBox("No se ha modificado ningún remitente de correo")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Imports the messages ticked in the preview grid, records the unticked ones as not to be
    ''' downloaded, and then refreshes the preview. Ticked messages go through the same save, hash,
    ''' unzip and completion steps as descargar_adjuntos, and only UIDs present in the grid are
    ''' touched. It returns the server message count, or Nothing if the user cancels.
    ''' </summary>
    Public Function descargar_adjuntos_seleccionados(ByVal id_cuenta_mail As Int32)
        Dim c As New Consultas(Me._permisos, Me._auth_id)
        Dim f As New Funciones(Me._permisos, Me._auth_id)
        Dim client As New OpenPop.Pop3.Pop3Client


        client.Connect(My.Settings.Servidor_POP3, 995, True)
        client.Authenticate(cuenta_mail, pass)

        Dim last As Int32 = client.GetMessageCount

        Dim ruta_previsualizar_importados As String = Me.ruta_destino_ficheros & "_IMPORTADOS_PREVIAMENTE_" & "\"


        Dim collect_uids As New List(Of String)
        collect_uids = client.GetMessageUids

        Dim lista_uids_importados As New List(Of String)
        ' Both recorded lists are read once at the start and used to skip UIDs already handled in
        ' earlier runs.
        lista_uids_importados = c.consulta_lista_string_campo_definido("SELECT cod_list_uid FROM lanrato_uids_email_descargados", "cod_list_uid")

        Dim lista_uids_no_importados As New List(Of String)
        lista_uids_no_importados = c.consulta_lista_string_campo_definido("SELECT cod_list_uid FROM lanrato_uids_email_no_descargados", "cod_list_uid")


        Dim lista_uids_importables As New List(Of String)
        Dim lista_uids_importables_seleccion_si As New List(Of String)
        Dim lista_uids_importables_seleccion_no As New List(Of String)

        Dim tlp_email As New TableLayoutPanel
        For Each ctrl As Control In f.ObtenerControles(Of TableLayoutPanel)(Me)
            If ctrl.Name = "tlp_email" Then
                tlp_email = CType(ctrl, TableLayoutPanel)
                Exit For
            End If
        Next
        Dim dtg_email = New DataGridView()
        For Each ctrl As Control In f.ObtenerControles(Of DataGridView)(tlp_email)
            If ctrl.Name = "dtg_email" Then
                dtg_email = CType(ctrl, DataGridView)
                Exit For
            End If
        Next

        ' Every grid row goes into lista_uids_importables and into exactly one of the ticked or
        ' unticked lists.
        For i As Int32 = 0 To (dtg_email.RowCount - 1)
            Dim cod_list_uid As String = dtg_email.Rows(i).Cells("cod_list_uid").Value
            If dtg_email.Rows(i).Cells("importar").Value = True Then
                lista_uids_importables.Add(cod_list_uid)
                lista_uids_importables_seleccion_si.Add(cod_list_uid)
            Else
                lista_uids_importables.Add(cod_list_uid)
                lista_uids_importables_seleccion_no.Add(cod_list_uid)
            End If
        Next
        If lista_uids_importables_seleccion_no.Count > 0 Then
            ' Any answer other than Yes, including Cancel, stops before anything is imported or
            ' marked, and the POP3 session is closed.
            If MsgBox("Hay elementos no seleccionados, ¿desea continuar sin subir los elementos no seleccionados?", MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then
                MsgBox("Proceso cancelado")
                client.Disconnect()
                Exit Function
            End If
        End If

        Dim uid_mensaje As String = ""
        ' The range covers every grid row because both loops below advance the same counter; with
        ' 5 rows the maximum is 4.
        pg.Maximum = Math.Max(lista_uids_importables.Count - 1, 0)
        tlp_encabezado_mail.Controls.Add(pg, 3, 0)
        pg.BringToFront()
        pg.Width = 180
        cuenta_pg = 0

        Dim _Message As OpenPop.Mime.Message
        Dim hash_ As String
        For r As Int32 = 0 To (lista_uids_importables_seleccion_si.Count - 1)
            ' A ticked message already recorded as downloaded is skipped.
            If Not lista_uids_importados.Contains(lista_uids_importables_seleccion_si(r)) Then
                ' A message no longer on the server is left out.
                _Message = Nothing
                ' A linear search maps the UID to its current POP3 message number, so a deletion
                ' on the server since the preview does not shift the wrong message in.
                For i As Int32 = 0 To (collect_uids.Count - 1)
                    If lista_uids_importables_seleccion_si(r) = collect_uids(i) Then

                        _Message = client.GetMessage(i + 1)
                        uid_mensaje = collect_uids(i)

                        Exit For
                    End If
                Next
                If _Message Is Nothing Then Continue For

                Dim from_ As String = _Message.Headers.From.ToString
                Dim from_limpio As String = f.normalizar_nombre_fichero(f.from_limpio(from_), 0)
                Dim f_mail As String = _Message.Headers.DateSent.ToString("yyyy-MM-dd HH:mm:ss")

                Dim dt_descargados As New DataTable

                dt_descargados.Columns.Add("cod_list_uid")
                dt_descargados.Columns.Add("from_")
                dt_descargados.Columns.Add("from_limpio")
                dt_descargados.Columns.Add("f_mail")
                dt_descargados.Columns.Add("is_completo")
                dt_descargados.Columns.Add("e_crear")
                dt_descargados.Columns.Add("f_crear")

                ' uid_mensaje holds the UID matched by the search above.
                dt_descargados.Rows.Add(uid_mensaje, from_, from_limpio, f_mail, 0, _auth_id, Now)

                ' The message row is inserted with is_completo 0 before its attachments are
                ' handled, as in descargar_adjuntos.
                Dim id_list_uid = f.insert_tabla(dt_descargados, "lanrato_uids_email_descargados")

                Dim contador_descargados As Integer = 0
                For Each attachment As OpenPop.Mime.MessagePart In _Message.FindAllAttachments()

                    Dim from As String = from_
                    Dim nombre_adjunto As String = Path.GetFileName(f.normalizar_nombre_fichero(attachment.FileName.Replace("*", "_"), 1))

                    ' The extension test is the same case-sensitive one, with ZIP included.
                    If attachment.FileName.EndsWith(".pdf") Or attachment.FileName.EndsWith(".dat") Or attachment.FileName.EndsWith(".PDF") Or attachment.FileName.EndsWith(".zip") Then

                        Dim lonitud_ruta = ruta_previsualizar_importados.Length
                        Dim longitud_fichero = nombre_adjunto.Length
                        Dim longitud_disponible As Int32 = 255 - lonitud_ruta
                        ' Same 255-character shortening, keeping the last four characters.
                        If (longitud_fichero + lonitud_ruta) > 255 Then
                            nombre_adjunto = nombre_adjunto.Substring(0, (longitud_disponible - 4)) & nombre_adjunto.Substring(longitud_fichero - 4, 4)
                        End If

                        System.IO.File.WriteAllBytes(Me.ruta_previsualizar & nombre_adjunto, attachment.Body)


                        hash_ = f.CreateMD5Sum(Me.ruta_previsualizar & nombre_adjunto)


                        ' If a hash-named preview copy already exists, the plain copy is deleted;
                        ' otherwise it is renamed.
                        If Not System.IO.File.Exists(Me.ruta_previsualizar & hash_ & "_" & nombre_adjunto) Then
                            Rename(Me.ruta_previsualizar & nombre_adjunto, Me.ruta_previsualizar & hash_ & "_" & nombre_adjunto)
                        Else
                            System.IO.File.Delete(Me.ruta_previsualizar & nombre_adjunto)
                        End If
                        nombre_adjunto = hash_ & "_" & nombre_adjunto


                        ' Content whose hash is already known is neither written to the
                        ' destination nor recorded again.
                        If Not f.existe_lanrato(hash_) Then
                            System.IO.File.WriteAllBytes(ruta_destino_ficheros & nombre_adjunto, attachment.Body)

                            Dim dt_files As New DataTable

                            dt_files.Columns.Add("hash_file")
                            dt_files.Columns.Add("id_list_uid")
                            dt_files.Columns.Add("nombre_file")
                            dt_files.Columns.Add("e_crear")
                            dt_files.Columns.Add("f_crear")

                            dt_files.Rows.Add(hash_, id_list_uid, nombre_adjunto, _auth_id, Now)
                            f.insert_tabla(dt_files, "lanrato_uids_email_hash_files")

                            contador_descargados = contador_descargados + 1
                            hash_ = ""
                        End If

                        If attachment.FileName.EndsWith(".zip") Then

                            ' The archive is read back from its hash-named path in the destination
                            ' folder.
                            Dim zip As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(IO.File.OpenRead(ruta_destino_ficheros & nombre_adjunto))
                            Dim Entry As ICSharpCode.SharpZipLib.Zip.ZipEntry

                            Do
                                Entry = zip.GetNextEntry
                                If Entry Is Nothing Then Exit Do
                                ' Entries are named with the sender prefix, and GetFileName then
                                ' drops any folder part, and with it the prefix when the entry
                                ' sits in a folder.
                                Dim nombre_entrada As String = "From (" & from & ")_" & Entry.Name
                                Dim name As String = f.normalizar_nombre_fichero(Path.GetFileName(nombre_entrada), 1)
                                Dim Filename As String = ruta_destino_ficheros & name
                                Dim hash_file_zip As String

                                Dim archivo As IO.FileStream
                                Dim archivo_completo As IO.FileStream

                                Try
                                    archivo = IO.File.Create(Me.ruta_previsualizar & name)
                                    archivo_completo = IO.File.Create(Filename)
                                Catch de As DirectoryNotFoundException
                                    IO.Directory.CreateDirectory(Path.GetDirectoryName(Filename))
                                    archivo = IO.File.Create(Me.ruta_previsualizar & name)
                                    archivo_completo = IO.File.Create(Filename)
                                End Try


                                ' The 2049-byte buffer feeds both output files until Read returns
                                ' 0.
                                Dim Buffer(2048) As Byte
                                Dim Size As Int32
                                Do
                                    Size = zip.Read(Buffer, 0, Buffer.Length)
                                    If Size <= 0 Then Exit Do
                                    archivo.Write(Buffer, 0, Size)
                                    archivo_completo.Write(Buffer, 0, Size)
                                Loop
                                archivo.Close()
                                archivo_completo.Close()
                                ' The whole entry is hashed once it is written and closed.
                                hash_file_zip = f.CreateMD5Sum(Me.ruta_previsualizar & name)
                                ' Only the destination copy of each entry is kept.
                                System.IO.File.Delete(Me.ruta_previsualizar & name)

                                If Not f.existe_lanrato(hash_file_zip) Then
                                    Dim dt_files_zip As New DataTable

                                    dt_files_zip.Columns.Add("hash_file")
                                    dt_files_zip.Columns.Add("id_list_uid")
                                    dt_files_zip.Columns.Add("nombre_file")
                                    dt_files_zip.Columns.Add("e_crear")
                                    dt_files_zip.Columns.Add("f_crear")

                                    dt_files_zip.Rows.Add(hash_file_zip, id_list_uid, name, _auth_id, Now)
                                    f.insert_tabla(dt_files_zip, "lanrato_uids_email_hash_files")
                                End If
                            Loop
                            zip.Close()

                        End If

                    End If
                Next

                ' The message is marked complete only when at least one direct attachment was new.
                If contador_descargados > 0 Then
                    id_list_uid = f.ejecutar_update("UPDATE lanrato_uids_email_descargados SET is_completo = 1 WHERE id_list_uid = " & id_list_uid)

                End If

            End If

            cuenta_pg = cuenta_pg + 1
            Application.DoEvents()
            If cuenta_pg <= pg.Maximum Then
                pg.Value = cuenta_pg

            End If
            Me.Controls.Remove(pg)

        Next

        ' Unticked messages not yet in the skipped table are recorded there so that later previews
        ' hide them; their attachments are never saved.
        For r As Int32 = 0 To (lista_uids_importables_seleccion_no.Count - 1)
            If Not lista_uids_no_importados.Contains(lista_uids_importables_seleccion_no(r)) Then
                _Message = Nothing

                For i As Int32 = 0 To (collect_uids.Count - 1)
                    If lista_uids_importables_seleccion_no(r) = collect_uids(i) Then

                        ' The full message is fetched only to read its sender and date.
                        _Message = client.GetMessage(i + 1)
                        uid_mensaje = collect_uids(i)

                        Exit For
                    End If
                Next
                ' Skipped when the UID is no longer on the server.
                If _Message Is Nothing Then Continue For

                Dim from_ As String = _Message.Headers.From.ToString
                Dim from_limpio As String = f.normalizar_nombre_fichero(f.from_limpio(from_), 0)
                Dim f_mail As String = _Message.Headers.DateSent.ToString("yyyy-MM-dd HH:mm:ss")

                Dim dt_no_descargados As New DataTable

                dt_no_descargados.Columns.Add("cod_list_uid")
                dt_no_descargados.Columns.Add("from_")
                dt_no_descargados.Columns.Add("from_limpio")
                dt_no_descargados.Columns.Add("f_mail")
                dt_no_descargados.Columns.Add("is_completo")
                dt_no_descargados.Columns.Add("e_crear")
                dt_no_descargados.Columns.Add("f_crear")

                ' Skipped messages are stored with is_completo 0.
                dt_no_descargados.Rows.Add(uid_mensaje, from_, from_limpio, f_mail, 0, _auth_id, Now)

                f.insert_tabla(dt_no_descargados, "lanrato_uids_email_no_descargados")
            End If

            cuenta_pg = cuenta_pg + 1
            Application.DoEvents()
            If cuenta_pg <= pg.Maximum Then
                pg.Value = cuenta_pg

            End If
            Me.Controls.Remove(pg)
        Next

        client.Disconnect()

        ' The refresh shows only messages that are still unrecorded.
        listar_correos_sin_descargar()

        Return last
    End Function

    ''' <summary>
    ''' The literal 1 does not choose the mailbox; the current fields do.
    ''' </summary>
    Private Sub bt_descarga_seleccionados_Click(sender As Object, e As EventArgs) Handles bt_descarga_seleccionados.Click
        Dim id_cuenta_mail = 1
        descargar_adjuntos_seleccionados(id_cuenta_mail)
    End Sub

    ''' <summary>
    ''' Requires acceso_pagares. It opens one Remesas_Pagares form with the current mailbox
    ''' credentials and the combo's account, or brings forward the open one found by form Name.
    ''' </summary>
    Private Sub bt_pagares_Click(sender As Object, e As EventArgs) Handles bt_pagares.Click

        Dim acceso_pagares As String = "acceso_pagares"
        If _permisos.Contains(acceso_pagares) Then
            Dim visibilidad_form As Boolean = False

            For Each aForm As Form In My.Application.OpenForms
                If aForm.Name = "Remesas_Pagares" Then
                    visibilidad_form = True
                End If
            Next

            ' A new instance is constructed in both branches but shown only when no form with that
            ' Name is open.
            Dim frm_remesas = New Remesas_Pagares
            If visibilidad_form = False Then

                frm_remesas.cuenta_mail = Me.cuenta_mail
                frm_remesas.pass = Me.pass
                frm_remesas._auth_id = Me._auth_id
                ' The account id is read from the combo at click time rather than from the field.
                frm_remesas.id_cuenta_mail_solvirel = cb_cuenta_mail.SelectedValue

                frm_remesas.Show()
            Else
                For Each aForm As Form In My.Application.OpenForms
                    If aForm.Name = "Remesas_Pagares" Then
                        aForm.Select()
                    End If
                Next
            End If
        Else
            MsgBox("No tienes permiso para acceder a envio de pagarés")
        End If
    End Sub

    ''' <summary>
    ''' After a Yes confirmation, copies the accounting document number and document id from the
    ''' general index onto stored file rows whose nombre_file matches the index's file name. Only
    ''' rows above a fixed id that still lack ID_DOC are changed.
    ''' </summary>
    Private Sub bt_general_index_Click(sender As Object, e As EventArgs) Handles bt_general_index.Click

        Dim c As New Consultas(Me._permisos, Me._auth_id)
        Dim msg As MsgBoxResult
        msg = MsgBox("Este proceso vincula los ficheros descargados por email con los nuevos datos generados por Lanrato para cada uno de esos ficheros. Este proceso puede tardar mas de 10 min. ¿quiere continuar?", MsgBoxStyle.YesNoCancel)
        If msg = MsgBoxResult.Yes Then
            Dim consulta As String = "UPDATE lanrato_uids_email_hash_files as f INNER JOIN `lanrato`.GENERAL_INDEX as g on g.IMPORTDATA$FILENAME=f.nombre_file SET f.ACCOUNTING$DOCUMENTREFNUMBER=g.ACCOUNTING$DOCUMENTREFNUMBER, " & vbCrLf &
                "f.ID_DOC=g.ID_DOC WHERE f.id_hash_file > 11900 AND f.ID_DOC IS NULL"

            ' A return value of 1 from ejecutar_update is treated as success, and any other value
            ' as an error.
            If c.ejecutar_update(consulta) = 1 Then
                MsgBox("El proceso ha concluido correctamente.")
            Else
                MsgBox("Se ha producido un error y no se ha completado el proceso.")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same single-instance pattern for Estado_Facturas, gated by acceso_estado_facturas.
    ''' </summary>
    Private Sub bt_estado_facturas_Click(sender As Object, e As EventArgs) Handles bt_estado_facturas.Click

        Dim acceso_estado_facturas As String = "acceso_estado_facturas"
        If _permisos.Contains(acceso_estado_facturas) Then
            Dim visibilidad_form As Boolean = False

            For Each aForm As Form In My.Application.OpenForms
                If aForm.Name = "Estado_Facturas" Then
                    visibilidad_form = True
                End If
            Next

            Dim frm_estado = New Estado_Facturas
            If visibilidad_form = False Then

                frm_estado.cuenta_mail = Me.cuenta_mail
                frm_estado.pass = Me.pass
                frm_estado._auth_id = Me._auth_id
                frm_estado.id_cuenta_mail_solvirel = cb_cuenta_mail.SelectedValue

                frm_estado.Show()
            Else
                For Each aForm As Form In My.Application.OpenForms
                    If aForm.Name = "Estado_Facturas" Then
                        aForm.Select()
                    End If
                Next
            End If
        Else
            MsgBox("No tienes permiso para acceder a estado facturas de proveedores")
        End If
    End Sub

    ''' <summary>
    ''' Same single-instance pattern for Matching_bills, gated by acceso_casar_facturas.
    ''' </summary>
    Private Sub bt_matching_Click(sender As Object, e As EventArgs) Handles bt_matching.Click

        Dim acceso_casar_facturas As String = "acceso_casar_facturas"
        If _permisos.Contains(acceso_casar_facturas) Then
            Dim visibilidad_form As Boolean = False

            For Each aForm As Form In My.Application.OpenForms
                If aForm.Name = "Matching_bills" Then
                    visibilidad_form = True
                End If
            Next

            Dim frm_matching = New Matching_bills
            If visibilidad_form = False Then

                frm_matching.cuenta_mail = Me.cuenta_mail
                frm_matching.pass = Me.pass
                frm_matching._auth_id = Me._auth_id
                frm_matching.id_cuenta_mail_solvirel = cb_cuenta_mail.SelectedValue

                frm_matching.Show()
            Else
                For Each aForm As Form In My.Application.OpenForms
                    If aForm.Name = "Matching_bills" Then
                        aForm.Select()
                    End If
                Next
            End If
        Else
            MsgBox("No tienes permiso para acceder a Matching_bills de proveedores")
        End If
    End Sub

    ''' <summary>
    ''' Opens the users form behind the same acceso_casar_facturas permission as matching; unlike
    ''' the other child forms it also receives the permission list.
    ''' </summary>
    Private Sub bt_usuarios_Click(sender As Object, e As EventArgs) Handles bt_usuarios.Click

        Dim acceso_casar_facturas As String = "acceso_casar_facturas"
        If _permisos.Contains(acceso_casar_facturas) Then
            Dim visibilidad_form As Boolean = False

            For Each aForm As Form In My.Application.OpenForms
                If aForm.Name = "UsuariosSolvirel" Then
                    visibilidad_form = True
                End If
            Next

            Dim frm_usuarios = New UsuariosSolvirel
            If visibilidad_form = False Then

                frm_usuarios.cuenta_mail = Me.cuenta_mail
                frm_usuarios.pass = Me.pass
                frm_usuarios._auth_id = Me._auth_id
                frm_usuarios._permisos = Me._permisos
                frm_usuarios.id_cuenta_mail_solvirel = cb_cuenta_mail.SelectedValue

                frm_usuarios.Show()
            Else
                For Each aForm As Form In My.Application.OpenForms
                    If aForm.Name = "UsuariosSolvirel" Then
                        aForm.Select()
                    End If
                Next
            End If
        Else
            MsgBox("No tienes permiso para acceder a UsuariosSolvirel")
        End If
    End Sub

    ''' <summary>
    ''' Opens the WorkFlow form behind the same acceso_casar_facturas permission, passing the
    ''' mailbox credentials and the combo's account.
    ''' </summary>
    Private Sub bt_workflow_Click(sender As Object, e As EventArgs) Handles bt_workflow.Click

        Dim acceso_casar_facturas As String = "acceso_casar_facturas"
        If _permisos.Contains(acceso_casar_facturas) Then
            Dim visibilidad_form As Boolean = False

            For Each aForm As Form In My.Application.OpenForms
                If aForm.Name = "WorkFlow" Then
                    visibilidad_form = True
                End If
            Next

            Dim frm_workflow = New WorkFlow
            If visibilidad_form = False Then

                frm_workflow.cuenta_mail = Me.cuenta_mail
                frm_workflow.pass = Me.pass
                frm_workflow._auth_id = Me._auth_id
                frm_workflow.id_cuenta_mail_solvirel = cb_cuenta_mail.SelectedValue

                frm_workflow.Show()
            Else
                For Each aForm As Form In My.Application.OpenForms
                    If aForm.Name = "WorkFlow" Then
                        aForm.Select()
                    End If
                Next
            End If
        Else
            MsgBox("No tienes permiso para acceder a WorkFlow de aprobadores")
        End If
    End Sub
End Class
