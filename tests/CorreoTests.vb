Imports System.Text
Imports BralaTro

''' <summary>Jobs 4 to 10: the invoice mailbox read over POP3 from Mail_Files.</summary>
Public Class CorreoTests
    Inherits ConServidores
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own mailbox helper, and its Dispose removes only the messages it
    ''' delivered.
    ''' </summary>
    Private ReadOnly buzon As New Buzon
    ''' <summary>
    ''' A sender unique to the test is how its grid rows and database rows are found among any other
    ''' mail present.
    ''' </summary>
    Private ReadOnly remitente As String = "prov" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@prueba.example"
    ''' <summary>
    ''' A minimal one-page PDF. The trailing comment holds a fresh GUID, so the bytes and their MD5
    ''' differ on every test. The hash-prefixed file names and hash_files rows therefore never
    ''' collide.
    ''' </summary>
    Private ReadOnly pdf As Byte() = Encoding.ASCII.GetBytes("%PDF-1.4" & vbLf & "1 0 obj <</Type/Catalog/Pages 2 0 R>> endobj" & vbLf &
        "2 0 obj <</Type/Pages/Kids[3 0 R]/Count 1>> endobj" & vbLf & "3 0 obj <</Type/Page/Parent 2 0 R/MediaBox[0 0 200 200]>> endobj" & vbLf &
        "trailer <</Root 1 0 R>>" & vbLf & "%%EOF" & vbLf & "% " & Guid.NewGuid().ToString() & vbLf)

    ''' <summary>
    ''' Order matters here. Downloaded rows are deleted by sender first, including the row the
    ''' search test renames to the new sender. Only then can hash_files rows left without a
    ''' downloaded parent be found and removed. The rest clears user 1001's records, GENERAL_INDEX
    ''' 9001 on both servers and the DOC9001 history folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        buzon.Dispose()
        BD.Ejecutar("DELETE FROM lanrato_uids_email_descargados WHERE from_ LIKE @p0 OR from_ = 'Nuevo <nuevo@prueba.example>'", "%" & remitente & "%")
        BD.Ejecutar("DELETE FROM lanrato_uids_email_hash_files WHERE id_list_uid NOT IN (SELECT id_list_uid FROM lanrato_uids_email_descargados)")
        BD.Ejecutar("DELETE FROM lanrato_uids_email_no_descargados WHERE e_crear = 1001")
        BD.Ejecutar("DELETE FROM lanrato.GENERAL_INDEX WHERE ID_GENERAL_INDEX = 9001")
        BD.Ejecutar("DELETE FROM lanrato_respuesta_email WHERE para = @p0", remitente)
        BD.Ejecutar("DELETE FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001")
        Sage.Valor("DELETE FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 9001")
        If Directory.Exists("/srv/bralatro/historicos/DOC9001") Then Directory.Delete("/srv/bralatro/historicos/DOC9001", True)
    End Sub

    ''' <summary>Mail_Files as Panel_Inicio opens it for usuario.admin.</summary>
    Private Function Principal() As Mail_Files
        Dim permisos As New ArrayList From {"acceso_bralaTro", "cambiar_pass", "acceso_devolucion_facturas"}
        ' User id 1001 is what the cleanup deletes by, through e_crear = 1001.
        Dim ventana As New Mail_Files With {._auth_id = "1001", ._permisos = permisos, ._id_acceso = 0}
        ventana.Show()
        Return ventana
    End Function

    ''' <summary>
    ''' Other messages may sit in the mailbox, so assertions look only at rows whose from_ contains
    ''' this test's sender.
    ''' </summary>
    Private Function FilasDelRemitente(g As DataGridView) As List(Of DataGridViewRow)
        Return g.Rows.Cast(Of DataGridViewRow)().Where(Function(r) CStr(r.Cells("from_").Value).Contains(remitente)).ToList()
    End Function

    ''' <summary>
    ''' Uppercase hex without dashes, 32 characters long. The assertions expect the program to put
    ''' this form in front of downloaded file names, as in Md5(pdf) &amp; "_factura.pdf".
    ''' </summary>
    Private Shared Function Md5(datos As Byte()) As String
        Using h = System.Security.Cryptography.MD5.Create()
            Return BitConverter.ToString(h.ComputeHash(datos)).Replace("-", "")
        End Using
    End Function

    ''' <summary>Previews, leaves only this test's message ticked and downloads it.</summary>
    Private Sub Descargar(ventana As Mail_Files, d As Dialogos)
        ventana.bt_previsualizar.PerformClick()
        ' Every importar box is set, true only on this sender's rows, so all other messages take
        ' the unticked path.
        For Each fila As DataGridViewRow In Rejilla(ventana, "dtg_email").Rows
            fila.Cells("importar").Value = CStr(fila.Cells("from_").Value).Contains(remitente)
        Next
        ' Yes answers the question about unticked items. OK is set back afterwards so that later
        ' dialogs receive it.
        d.Respuesta = DialogResult.Yes
        ventana.bt_descarga_seleccionados.PerformClick()
        d.Respuesta = DialogResult.OK
    End Sub

    <Fact>
    Public Sub preview_lists_pending_messages_and_keeps_their_importable_files()
        ' Three attachments are delivered, yet two are expected to be importable: the PDF and the
        ' .dat file are kept, and the .txt is not.
        buzon.Entregar(remitente, Tuple.Create("factura.pdf", pdf), Tuple.Create("datos.dat", Encoding.ASCII.GetBytes("1;2")), Tuple.Create("nota.txt", Encoding.ASCII.GetBytes("x")))
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Principal()
                ventana.bt_previsualizar.PerformClick()

                Dim correos = Rejilla(ventana, "dtg_email")
                Dim fila = FilasDelRemitente(correos).Single()
                Assert.Equal("3", CStr(fila.Cells("total_ficheros_adjuntos").Value))
                Assert.Equal("2", CStr(fila.Cells("ficheros_importables").Value))
                ' The counter shows the total number of rows in the mail grid.
                Assert.Equal(CStr(correos.RowCount), ventana.tb_contador_email.Text)
                Dim ficheros = FilasDelRemitente(Rejilla(ventana, "dtg_ficheros"))
                ' The first name must match exactly. For the second, the first 33 characters are
                ' skipped, for example 32 hex digits plus "_", leaving "datos.dat", so only its
                ' tail is compared.
                Assert.Equal({Md5(pdf) & "_factura.pdf", "datos.dat"}, ficheros.Select(Function(r) CStr(r.Cells("nombre_file").Value)).Select(Function(n, i) If(i = 0, n, n.Substring(33))))
                ' Previewing alone already writes the PDF into the preview folder under its
                ' hash-prefixed name.
                Assert.True(File.Exists("/srv/bralatro/previsualizar/" & Md5(pdf) & "_factura.pdf"))

            End Sub)
    End Sub

    <Fact>
    Public Sub ticking_and_unticking_a_mail_updates_the_selection_counters()
        buzon.Entregar(remitente, Tuple.Create("factura.pdf", pdf), Tuple.Create("datos.dat", Encoding.ASCII.GetBytes("1;2")))
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Principal()
                ventana.bt_previsualizar.PerformClick()
                Dim correos = Rejilla(ventana, "dtg_email")
                Dim ficheros = Rejilla(ventana, "dtg_ficheros")
                Dim fila = FilasDelRemitente(correos).Single()
                ' Both selection counters are read as one pair, so each state is checked with a
                ' single comparison.
                Dim contadores = Function() Tuple.Create(ventana.tb_email_seleccionados.Text, ventana.tb_ficheros_seleccionados.Text)
                ' The user brings the row's importar box into view and clicks it, then clicks it again.
                correos.CurrentCell = fila.Cells("importar")
                ' The cell's on-screen rectangle; clicking at its centre reaches the check box the
                ' way a user would.
                Dim celda = correos.GetCellDisplayRectangle(correos.CurrentCell.ColumnIndex, fila.Index, False)
                Clic(correos, celda.X + celda.Width \ 2, celda.Y + celda.Height \ 2)
                ' The row starts ticked after preview, so one click unticks it. The counters then
                ' drop by this message and its two files.
                Assert.Equal(False, fila.Cells("importar").EditedFormattedValue)
                Assert.Equal(Tuple.Create(CStr(correos.RowCount - 1), CStr(ficheros.RowCount - 2)), contadores())

                ' Waiting longer than the system double-click time makes the second click count as
                ' a separate click.
                Threading.Thread.Sleep(SystemInformation.DoubleClickTime + 100)
                Clic(correos, celda.X + celda.Width \ 2, celda.Y + celda.Height \ 2)
                Assert.Equal(True, fila.Cells("importar").EditedFormattedValue)
                ' Ticking again restores the full counts of messages and files.
                Assert.Equal(Tuple.Create(CStr(correos.RowCount), CStr(ficheros.RowCount)), contadores())
            End Sub)
    End Sub

    <Fact>
    Public Sub download_stores_ticked_messages_and_records_unticked_ones()
        buzon.Entregar(remitente, Tuple.Create("factura.pdf", pdf))
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Principal()
                ventana.bt_previsualizar.PerformClick()
                ' Taken before download; every pending message except this test's one will be
                ' unticked.
                Dim pendientes = Rejilla(ventana, "dtg_email").RowCount
                Descargar(ventana, d)

                Assert.Contains("Hay elementos no seleccionados, ¿desea continuar sin subir los elementos no seleccionados?", d.Tomar())
                Dim nombre = Md5(pdf) & "_factura.pdf"
                ' Downloaded files go into a folder named after the current year, under the
                ' hash-prefixed name.
                Assert.True(File.Exists("/srv/bralatro/facturas/" & Now.Year & "/" & nombre))
                Dim id = BD.Valor("SELECT id_list_uid FROM lanrato_uids_email_descargados WHERE from_ = @p0 AND is_completo = 1", remitente)
                Assert.Equal(nombre, BD.Valor("SELECT nombre_file FROM lanrato_uids_email_hash_files WHERE id_list_uid = @p0 AND hash_file = @p1", id, Md5(pdf)))
                ' Each unticked message is recorded once by user 1001, giving the pending count
                ' minus this test's message.
                Assert.Equal(CLng(pendientes - 1), CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_uids_email_no_descargados WHERE e_crear = 1001")))
                ' After the download the mail grid is empty.
                Assert.Equal(0, Rejilla(ventana, "dtg_email").RowCount)
            End Sub)
    End Sub

    <Fact>
    Public Sub download_extracts_the_files_of_a_zip_attachment()
        Dim zip As New MemoryStream
        ' IsStreamOwner = False lets disposing the writer finish the archive while leaving the
        ' MemoryStream open for ToArray.
        Using archivo As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(zip) With {.IsStreamOwner = False}
            archivo.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("dentro.pdf"))
            archivo.Write(pdf, 0, pdf.Length)
        End Using
        buzon.Entregar(remitente, Tuple.Create("facturas.zip", zip.ToArray()))
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Principal()
                Descargar(ventana, d)
                ' A file taken from a zip is named "From (" + sender + ")_" + entry name, not
                ' given the hash prefix; its bytes must equal the original PDF.
                Dim nombre = "From (" & remitente & ")_dentro.pdf"
                Assert.Equal(pdf, File.ReadAllBytes("/srv/bralatro/facturas/" & Now.Year & "/" & nombre))
                Assert.Equal(nombre, BD.Valor("SELECT nombre_file FROM lanrato_uids_email_hash_files WHERE hash_file = @p0", Md5(pdf)))
            End Sub)
    End Sub

    <Fact>
    Public Sub search_finds_by_sender_file_and_document_and_changes_the_sender_of_the_selection()
        buzon.Entregar(remitente, Tuple.Create("factura.pdf", pdf))
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Principal()
                Descargar(ventana, d)
                ' The dialog messages of the download are taken here, so that later checks see
                ' only new ones.
                d.Tomar()
                Dim nombre = Md5(pdf) & "_factura.pdf"
                ' This GENERAL_INDEX row links the file name to DOC9001 and accounting number
                ' 269001. The index button must then copy DOC9001 into hash_files.
                BD.Ejecutar("INSERT INTO lanrato.GENERAL_INDEX (ID_GENERAL_INDEX, ID_DOC, IMPORTDATA$FILENAME, ACCOUNTING$DOCUMENTREFNUMBER) VALUES (9001, 'DOC9001', @p0, '269001')", nombre)

                d.Respuesta = DialogResult.Yes
                ventana.bt_general_index.PerformClick()
                d.Respuesta = DialogResult.OK
                Assert.Equal("El proceso ha concluido correctamente.", d.Tomar().Last())
                Assert.Equal("DOC9001", BD.Valor("SELECT ID_DOC FROM lanrato_uids_email_hash_files WHERE nombre_file = @p0", nombre))

                ' Filtering by accounting number must return only this file, via the GENERAL_INDEX
                ' link just created.
                ventana.tb_acountingdocument.Text = "269001"
                ventana.bt_filtrar.PerformClick()
                Assert.Equal(nombre, CStr(Rejilla(ventana, "dtg_ficheros").Rows.Cast(Of DataGridViewRow)().Single().Cells("nombre_file").Value))
                ventana.bt_limpiar.PerformClick()
                Assert.Equal("", ventana.tb_acountingdocument.Text)

                ' Part of a file name, here its hash prefix, is enough to find the message.
                ventana.tb_nombrefichero.Text = Md5(pdf)
                ventana.bt_filtrar.PerformClick()
                Assert.Single(FilasDelRemitente(Rejilla(ventana, "dtg_email")))
                ventana.bt_limpiar.PerformClick()

                ventana.tb_from.Text = remitente
                ventana.bt_filtrar.PerformClick()
                Dim correos = Rejilla(ventana, "dtg_email")
                Dim id = CInt(correos.Rows(0).Cells("id_list_uid").Value)
                correos.Rows(0).Selected = True
                ' Queued text answers the input prompt asking for the new sender.
                d.Entradas.Enqueue("Nuevo <nuevo@prueba.example>")
                ventana.bt_carga_manual.PerformClick()

                Assert.Equal({"Introduce el correo original que deseas guardar en la base de datos.", "Se han modificado 1 remitentes de correo"}, d.Tomar())
                ' The live row keeps the same id_list_uid, with the bare address in from_limpio.
                ' The old row survives with f_eliminar set, as the next count shows.
                Assert.Equal("nuevo@prueba.example", BD.Valor("SELECT from_limpio FROM lanrato_uids_email_descargados WHERE id_list_uid = @p0 AND f_eliminar IS NULL", id))
                Assert.Equal(1L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_uids_email_descargados WHERE from_ = @p0 AND f_eliminar IS NOT NULL", remitente)))
            End Sub)
    End Sub

    <Fact>
    Public Sub clicking_a_file_row_opens_the_document_with_the_default_viewer()
        buzon.Entregar(remitente, Tuple.Create("visor.pdf", pdf))
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Principal()
                ventana.bt_previsualizar.PerformClick()
                Dim ficheros = Rejilla(ventana, "dtg_ficheros")
                Dim fila = FilasDelRemitente(ficheros).Single()

                ' A single CellClick on the file name must open it, with no dialog shown.
                Pulsar(ficheros, "CellClick", "nombre_file", fila.Index)

                Assert.Empty(d.Tomar())
                Assert.Equal("Documento abierto con la aplicación predeterminada de Windows.", ventana.Gb_visor.Controls.OfType(Of Label)().Single().Text)
                Dim proceso = Visor(Md5(pdf) & "_visor.pdf")
                Assert.NotNull(proceso)
                ' The viewer is killed so it does not outlive the test.
                proceso.Kill()
            End Sub)
    End Sub

    ''' <summary>The viewer process whose command line names the file (it starts through xdg-open).</summary>
    Private Shared Function Visor(fichero As String) As Process
        ' Polls up to 50 times at 200 ms, about 10 seconds, reading /proc/<pid>/cmdline for a
        ' process naming both the file and mupdf. An IOException from a process that ends mid-scan
        ' is ignored.
        For intento = 1 To 50
            For Each p In Process.GetProcesses()
                Try
                    If File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(fichero) AndAlso File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains("mupdf") Then Return p
                Catch ex As IOException
                End Try
            Next
            Threading.Thread.Sleep(200)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub mailbox_password_changes_with_history_and_needs_eight_characters()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Principal()
                Assert.True(ventana.tlp_password.Visible)
                ventana.bt_cambiar_pass.PerformClick()
                ' Finally restores the original password of row 1 and deletes the history rows
                ' even when an assertion fails, so later tests find the starting state.
                Try
                    ventana.tb_new_pass.Text = "corta"
                    ventana.bt_new_pass.PerformClick()
                    ' Five characters are refused with the minimum-length message.
                    Assert.Equal({"La contraseña debe tener al menos 8 caracteres"}, d.Tomar())

                    ventana.tb_new_pass.Text = "NuevaClave2027"
                    ventana.bt_new_pass.PerformClick()

                    Assert.Equal({"Contraseña modificada"}, d.Tomar())
                    Assert.Equal("NuevaClave2027", BD.Valor("SELECT password FROM lanrato_password WHERE id_password = 1 AND f_eliminar IS NULL"))
                    ' The previous password survives as the newest deleted row of the same
                    ' account.
                    Assert.Equal("FacturasDemo2026", BD.Valor("SELECT password FROM lanrato_password WHERE id_cuenta_mail_solvirel = 1 AND f_eliminar IS NOT NULL ORDER BY id_password DESC LIMIT 1"))
                Finally
                    BD.Ejecutar("UPDATE lanrato_password SET password = 'FacturasDemo2026', e_crear = 1001 WHERE id_password = 1")
                    BD.Ejecutar("DELETE FROM lanrato_password WHERE id_password <> 1")
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub returning_an_invoice_mails_the_sender_with_reason_copies_and_the_document()
        buzon.Entregar(remitente, Tuple.Create("factura.pdf", pdf))
        Dim enviados As New Enviados
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Sesion.Principal()
                Descargar(ventana, d)
                Dim nombre = Md5(pdf) & "_factura.pdf"
                BD.Ejecutar("INSERT INTO lanrato.GENERAL_INDEX (ID_GENERAL_INDEX, ID_DOC, IMPORTDATA$FILENAME, ACCOUNTING$DOCUMENTREFNUMBER) VALUES (9001, 'DOC9001', @p0, '269001')", nombre)
                Sage.Valor("INSERT INTO [CuentaCliente_19593].[dbo].[GENERAL_INDEX] ([ID_GENERAL_INDEX], [ID_DOC], [ACCOUNTING$ACCOUNTINGSTATUS]) VALUES (9001, 'DOC9001', 'Processing')")
                Directory.CreateDirectory("/srv/bralatro/historicos/DOC9001")
                ' A QDOC with Processing status and an empty Varchar04P, ending in a carriage
                ' return, which the return must rewrite.
                File.WriteAllText("/srv/bralatro/historicos/DOC9001/DOC9001.QDOC", "<Document><State01>No contabilizado</State01><Varchar04P></Varchar04P><AccountingStatus>Processing</AccountingStatus></Document>" & vbCr)
                ' A temporary copy left by an earlier run that failed before its rename.
                File.WriteAllText("/srv/bralatro/historicos/DOC9001/DOC9001_.QDOC", "<Document></Document>" & vbCr)
                d.Respuesta = DialogResult.Yes
                ' Yes confirms the index step, which links the downloaded file to DOC9001 as in
                ' the search test.
                ventana.bt_general_index.PerformClick()
                ventana.tb_from.Text = remitente
                ventana.bt_filtrar.PerformClick()
                ' Filtering by sender leaves this test's file as the only row, so row 0 is the one
                ' returned.
                Rejilla(ventana, "dtg_ficheros").Rows(0).Selected = True
                ventana.bt_devolver_factura.PerformClick()
                d.Tomar()

                Dim correo = Application.OpenForms.OfType(Of Email)().Single()
                Assert.Equal(remitente, correo.tb_para.Text)
                ' Reason 1 fills both the subject and the default text; the file name "factura"
                ' appears in both.
                correo.cb_asunto.SelectedValue = 1
                Assert.Equal("Devolución factura factura - prueba", correo.tb_asunto.Text)
                Assert.Equal("Les devolvemos la factura factura. Motivo: Falta pedido. Indiquen el número de pedido.", correo.tb_texto_por_defecto.Text)
                ' The free text contains &, < and >, which must be escaped when stored in the QDOC
                ' XML.
                correo.tb_texto_libre.Text = "Pedido de Norte & Sur <urgente>"
                correo.tb_concopia.Text = "otra@prueba.example"
                correo.bt_anadir_concopia.PerformClick()
                correo.bt_enviar.PerformClick()
                ' The expected sequence is the confirmation question, its answer and then the
                ' success message.
                Assert.Equal({"Va a enviar un correo de devolución de factura, ¿Es correcto?", "Correcto", "Mensaje enviado correctamente."}, d.Tomar())

                ' One double-click on the invoice's label removes the attachment.
                Dim adjunto = correo.tlp_adjuntar_doc.Controls.OfType(Of Label)().Single()
                Assert.Equal("factura", adjunto.Text)
                ' The attachment is removed after sending; one double-click must be enough.
                DobleClic(adjunto)
                Assert.Empty(correo.tlp_adjuntar_doc.Controls.OfType(Of Label)())
            End Sub)
        Dim mensaje = enviados.Nuevos().Single()
        Assert.Equal(remitente, mensaje.To.Mailboxes.Single().Address)
        ' The fixed accounting copy plus the address added by hand.
        Assert.Equal({"contabilidad.proveedores@empresa.example", "otra@prueba.example"}, mensaje.Cc.Mailboxes.Select(Function(m) m.Address).OrderBy(Function(a) a))
        Assert.Equal("Devolución factura factura - prueba", mensaje.Subject)
        Assert.Equal(Md5(pdf) & "_factura.pdf", mensaje.Attachments.OfType(Of MimeKit.MimePart)().Single().FileName)
        Assert.Contains("Motivo: Falta pedido.", mensaje.HtmlBody)
        Assert.Equal(1, CInt(BD.Valor("SELECT enviado FROM lanrato_respuesta_email WHERE para = @p0 AND id_motivo = 1", remitente)))
        ' The returned invoice is marked on SQL Server (templates 110) and in its QDOC file (111).
        Assert.Equal("Incontabilizable|Devuelta|" & Today.ToString("yyyy-MM-dd"), CStr(Sage.Valor("SELECT CONCAT([ACCOUNTING$ACCOUNTINGSTATUS], '|', [WORKFLOW$WFDOCUMENTSTATE], '|', [CUSTOM$DATE01P]) FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 9001")))
        Assert.StartsWith("FCT. ", CStr(Sage.Valor("SELECT [CUSTOM$VARCHAR04P] FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 9001")))
        Dim qdoc = File.ReadAllText("/srv/bralatro/historicos/DOC9001/DOC9001.QDOC")
        Assert.Contains("<AccountingStatus>Incontabilizable</AccountingStatus>", qdoc)
        Assert.Contains("<Varchar04P>FCT. ", qdoc)
        ' XDocument.Parse succeeds only on well-formed XML, and Value returns the unescaped text.
        ' The free text must therefore have been stored escaped and intact.
        Assert.Contains("Pedido de Norte & Sur <urgente>", System.Xml.Linq.XDocument.Parse(qdoc).Root.Element("Varchar04P").Value)
        ' The rewrite is logged exactly once as correct for user 1001.
        Assert.Equal(1L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001 AND resultado = 'correcto' AND sql_ LIKE '%Incontabilizable%'")))
    End Sub
End Class
