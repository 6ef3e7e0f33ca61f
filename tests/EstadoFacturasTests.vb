Imports BralaTro

''' <summary>Jobs 13 to 16: Estado_Facturas, opened from Mail_Files after signing in.</summary>
Public Class EstadoFacturasTests
    Inherits ConServidores
    Implements IDisposable

    ''' <summary>
    ''' A fresh test-class instance is built for each test, so each test gets its own CIF: "E"
    ''' followed by the first 8 characters of a new GUID's hex form, in upper case. That keeps the
    ''' supplier rows a test creates apart from the seeded ones and from other tests' rows, and lets
    ''' Dispose find them by this value.
    ''' </summary>
    Private ReadOnly cif As String = "E" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()

    ''' <summary>
    ''' Runs after each test and removes what the tests below may have written. The supplier rows
    ''' match this instance's CIF, and the mail and log rows match the subject and recipients those
    ''' tests use.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BD.Ejecutar("DELETE FROM lanrato_proveedores WHERE cif = @p0", cif)
        BD.Ejecutar("DELETE FROM lanrato_respuesta_email WHERE e_crear = 1001 AND asunto = 'Estado Facturas Proveedores'")
        ' These two descriptions are the log lines the failing-send tests leave: one for the
        ' seeded supplier's address and one for the supplier whose e-mail is 'sin-arroba'.
        BD.Ejecutar("DELETE FROM cptcn_log WHERE descripcion IN ('enviado = 0, facturacion@norte.example, Estado Facturas Proveedores', 'enviado = 0, sin-arroba, Estado Facturas Proveedores')")
        ' Covers mail rows for recipients that have no subject filter above, such as the
        ' 'sin-arroba' supplier and the second supplier reached when picked invoice rows are sent.
        BD.Ejecutar("DELETE FROM lanrato_respuesta_email WHERE e_crear = 1001 AND para IN ('sin-arroba', 'pedidos@este.example')")
    End Sub

    ''' <summary>
    ''' Opens the window through the main window's button and returns it. Single throws when none,
    ''' or more than one, Estado_Facturas is open, so a window that was not opened or was opened
    ''' twice fails the test here.
    ''' </summary>
    Private Shared Function Abrir() As Estado_Facturas
        Principal().bt_estado_facturas.PerformClick()
        Return Application.OpenForms.OfType(Of Estado_Facturas)().Single()
    End Function

    ''' <summary>
    ''' Reads the "cif" cell of each row of the suppliers grid inside the gb_proveedores group box,
    ''' in the grid's current row order. Filters applied to the grid therefore show up directly in
    ''' this list.
    ''' </summary>
    Private Shared Function Proveedores(ventana As Estado_Facturas) As List(Of String)
        Return Rejilla(ventana.gb_proveedores, "dtg_proveedores").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("cif").Value)).ToList()
    End Function

    ''' <summary>
    ''' Sets the "enviar" check cell on every row: true when the row's CIF is among cifs, false
    ''' otherwise. Rows marked by an earlier call are cleared, and a call with no CIFs unchecks
    ''' every row.
    ''' </summary>
    Private Shared Sub Marcar(ventana As Estado_Facturas, ParamArray cifs() As String)
        For Each fila As DataGridViewRow In Rejilla(ventana.gb_proveedores, "dtg_proveedores").Rows
            fila.Cells("enviar").Value = cifs.Contains(CStr(fila.Cells("cif").Value))
        Next
    End Sub

    <Fact>
    Public Sub suppliers_list_searches_as_you_type_and_shows_only_habituals()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ' A subset check, so further suppliers in the table do not break the test as long
                ' as the three seeded CIFs are listed.
                Assert.Subset(New HashSet(Of String)(Proveedores(ventana)), New HashSet(Of String)({"B11111111", "B22222222", "B33333333"}))
                ' The total box must hold the grid's row count as text; for example, 3 rows give
                ' "3".
                Assert.Equal(CStr(Proveedores(ventana).Count), ventana.tb_total_proveedores.Text)

                ' Assigning Text raises the search in place. Only the supplier whose name contains
                ' "SUR" may remain, and it must be the only row.
                ventana.tb_buscar.Text = "SUR"
                Assert.Equal({"B22222222"}, Proveedores(ventana))
                ' Clears the search so the habitual filter below starts from the full list.
                ventana.tb_buscar.Text = ""

                ' The button toggles the filter: the first click hides non-habitual suppliers such
                ' as B22222222, and the second click, below, brings them back.
                ventana.bt_solo_habituales.PerformClick()
                Assert.Contains("B11111111", Proveedores(ventana))
                Assert.DoesNotContain("B22222222", Proveedores(ventana))
                ventana.bt_solo_habituales.PerformClick()
                Assert.Contains("B22222222", Proveedores(ventana))
            End Sub)
    End Sub

    <Fact>
    Public Sub new_supplier_becomes_habitual_and_changes_its_email_keeping_history()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ' This setting is replaced by Yes on the next assignment before any box opens, so
                ' every box answered in this test gets Yes.
                d.Respuesta = DialogResult.No
                ' Each InputBox that opens takes the next queued entry, so the CIF, the name and
                ' the e-mail are handed out in this order.
                For Each entrada In {cif, "PRUEBA " & cif, "antes@prueba.example"}
                    d.Entradas.Enqueue(entrada)
                Next
                d.Respuesta = DialogResult.Yes
                ventana.bt_nuevo_proveedor.PerformClick()
                ' Tomar also returns the labels of the InputBoxes that were answered, so only the
                ' last text, the confirmation box, is checked.
                Assert.Equal("Se ha creado el proveedor", d.Tomar().Last())
                Assert.Equal("antes@prueba.example", BD.Valor("SELECT e_mail FROM lanrato_proveedores WHERE cif = @p0", cif))

                ' Narrows the grid to the new supplier before marking it, so the habitual buttons
                ' act on that row alone.
                ventana.tb_buscar.Text = "PRUEBA " & cif
                Marcar(ventana, cif)
                ventana.bt_quitar_habitual.PerformClick()
                ' "f_eliminar IS NULL" picks the current row of the supplier. Rows with a removal
                ' date are kept as history, as the count below checks.
                Assert.Equal(0, CInt(BD.Valor("SELECT is_habitual FROM lanrato_proveedores WHERE cif = @p0 AND f_eliminar IS NULL", cif)))
                Marcar(ventana, cif)
                ventana.bt_anadir_habitual.PerformClick()
                Assert.Equal(1, CInt(BD.Valor("SELECT is_habitual FROM lanrato_proveedores WHERE cif = @p0 AND f_eliminar IS NULL", cif)))

                Marcar(ventana, cif)
                ' The e-mail change reads its new address from the next InputBox, so the address
                ' is queued before the click.
                d.Entradas.Enqueue("despues@prueba.example")
                ventana.bt_cambiar_correo.PerformClick()
                Assert.Equal("despues@prueba.example", BD.Valor("SELECT e_mail FROM lanrato_proveedores WHERE cif = @p0 AND f_eliminar IS NULL", cif))
                ' Three closed rows, one for each change made above: removing the habitual flag,
                ' adding it back and changing the e-mail.
                Assert.Equal(3L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_proveedores WHERE cif = @p0 AND f_eliminar IS NOT NULL", cif)))
            End Sub)
    End Sub

    <Fact>
    Public Sub send_list_takes_each_supplier_once_and_shows_its_invoice_state()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                Marcar(ventana, "B11111111", "B33333333")
                ventana.bt_anadir_proveedor.PerformClick()
                ' The second click adds the same marked suppliers again; the assertion below
                ' expects each CIF only once.
                ventana.bt_anadir_proveedor.PerformClick()
                Dim envio = Rejilla(ventana.gb_proveedores_envio, "dtg_proveedores_envio")
                ' Sorted before comparing, so the send grid's own row order does not matter.
                Assert.Equal({"B11111111", "B33333333"}, envio.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("cif").Value)).OrderBy(Function(c) c))

                ' Ticks the "eliminar" cell of the B33333333 row. The remove button then drops
                ' only the ticked row, leaving one.
                envio.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("cif").Value) = "B33333333").Cells("eliminar").Value = True
                ventana.bt_quitar_proveedor.PerformClick()
                envio = Rejilla(ventana.gb_proveedores_envio, "dtg_proveedores_envio")
                Assert.Equal(1, envio.RowCount)

                ' The start date must come before the invoice's date, or the state grid below
                ' would have no row.
                ventana.dtp_desde.Value = New Date(2026, 1, 1)
                ' Double-clicks row 0 of the send grid, now B11111111 alone, to load that
                ' supplier's invoices.
                Pulsar(envio, "CellDoubleClick", "cif", 0)
                Dim estado = Rejilla(ventana.gb_estado_facturas, "dtg_estado_facturas")
                Dim factura = estado.Rows.Cast(Of DataGridViewRow)().Single()
                Assert.Equal("F-2026-001", CStr(factura.Cells("numero_fra").Value))
                ' The date is compared as text, with the day before the month.
                Assert.Equal("01/12/2026", CStr(factura.Cells("fecha_pagare_confirming").Value))
            End Sub)
    End Sub

    <Fact>
    Public Sub send_mails_the_invoice_state_table_to_each_supplier_of_the_list()
        ' Built before the window sends anything. Nuevos() is read only after Probar returns, when
        ' the form thread has ended.
        Dim enviados As New Enviados
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ventana.dtp_desde.Value = New Date(2026, 1, 1)
                Marcar(ventana, "B11111111")
                ventana.bt_anadir_proveedor.PerformClick()
                ventana.bt_enviar.PerformClick()
                ' An exact list, so any extra message box during the send fails the test.
                Assert.Equal({"Se han enviado correctamente 1 email, de un total de 1 marcados para enviar. Proceso terminado"}, d.Tomar())
            End Sub)
        Dim mensaje = enviados.Nuevos().Single()
        Assert.Equal("facturacion@norte.example", mensaje.To.Mailboxes.Single().Address)
        Assert.Equal("contabilidad.proveedores@empresa.example", mensaje.Cc.Mailboxes.Single().Address)
        Assert.Equal("usuario.admin@solvirel-e.com", mensaje.From.Mailboxes.Single().Address)
        Assert.Equal("Estado Facturas Proveedores", mensaje.Subject)
        Assert.DoesNotContain("No hay registros pendientes", mensaje.HtmlBody)
        ' Line breaks in the body are turned into LF so that the expected cell, written with vbLf,
        ' matches whatever line endings the body uses.
        Assert.Contains("<td valign=top style='border:solid windowtext 1.5pt;" & vbLf & "  padding:0cm 5.4pt 0cm 5.4pt'>F-2026-001</td>", mensaje.HtmlBody.Replace(vbCrLf, vbLf))
        ' "ORDER BY f_crear DESC LIMIT 1" takes the newest mail row for that recipient, so rows
        ' from earlier runs do not count.
        Assert.Equal(1, CInt(BD.Valor("SELECT enviado FROM lanrato_respuesta_email WHERE para = 'facturacion@norte.example' AND asunto = 'Estado Facturas Proveedores' ORDER BY f_crear DESC LIMIT 1")))
    End Sub

    <Fact>
    Public Sub rows_picked_in_the_invoice_grid_go_only_to_their_supplier()
        Dim enviados As New Enviados
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ventana.dtp_desde.Value = New Date(2026, 1, 1)
                Marcar(ventana, "B11111111", "B33333333")
                ventana.bt_anadir_proveedor.PerformClick()
                Dim envio = Rejilla(ventana.gb_proveedores_envio, "dtg_proveedores_envio")
                Pulsar(envio, "CellDoubleClick", "cif", envio.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("cif").Value) = "B11111111").Index)
                ' Selecting a row in the invoice grid makes the send use the picked rows. The two
                ' queued entries answer the two InputBoxes in order.
                Rejilla(ventana.gb_estado_facturas, "dtg_estado_facturas").Rows(0).Selected = True
                d.Entradas.Enqueue("Su factura")
                d.Entradas.Enqueue("Consulta")
                ventana.bt_enviar.PerformClick()
            End Sub)
        Dim mensajes = enviados.Nuevos()
        ' The picked invoice goes to its own supplier with the typed subject, while the other
        ' supplier in the list gets a mail without that invoice.
        Assert.Equal("Su factura", mensajes.Single(Function(m) m.To.Mailboxes.Single().Address = "facturacion@norte.example").Subject)
        Assert.DoesNotContain("F-2026-001", mensajes.Single(Function(m) m.To.Mailboxes.Single().Address = "pedidos@este.example").HtmlBody)
    End Sub

    <Fact>
    Public Sub a_send_that_fails_before_the_last_is_reported_as_an_error()
        Dialogos.Probar(
            Sub(d)
                ' The inserted supplier has an e-mail without "@" and is added to the list before
                ' B11111111, so its failing send is not the last one.
                BD.Ejecutar("INSERT INTO lanrato_proveedores (cif, nombre, e_mail, is_habitual, e_crear, f_crear) VALUES (@p0, @p1, 'sin-arroba', 0, 1001, NOW())", cif, "PRUEBA " & cif)
                Dim ventana = Abrir()
                Marcar(ventana, cif)
                ventana.bt_anadir_proveedor.PerformClick()
                Marcar(ventana, "B11111111")
                ventana.bt_anadir_proveedor.PerformClick()
                ventana.bt_enviar.PerformClick()
                ' Only the last box text, the closing summary, is checked; boxes shown earlier in
                ' the send are not.
                Assert.Equal("Se ha producido un error al enviar alguno de los correos indicados. Proceso terminado", d.Tomar().Last())
            End Sub)
    End Sub

    <Fact>
    Public Sub a_send_the_mail_server_refuses_is_logged_as_not_sent()
        Dim enviados As New Enviados
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ' Changes the password held on the default Panel_Inicio instance, so the test
                ' expects the mail server to refuse the send.
                BralaTro.My.MyProject.Forms.Panel_Inicio.contraseña = "otra"
                Marcar(ventana, "B11111111")
                ventana.bt_anadir_proveedor.PerformClick()
                ventana.bt_enviar.PerformClick()
                Dim mensajes = d.Tomar()
                ' The first box reports the exception, and the last box is the error summary.
                Assert.StartsWith("Excepcion: ", mensajes(0))
                Assert.Equal("Se ha producido un error al enviar alguno de los correos indicados. Proceso terminado", mensajes.Last())
            End Sub)
        Assert.Empty(enviados.Nuevos())
        Assert.Equal(0, CInt(BD.Valor("SELECT enviado FROM lanrato_respuesta_email WHERE para = 'facturacion@norte.example' AND asunto = 'Estado Facturas Proveedores' ORDER BY f_crear DESC LIMIT 1")))
        ' Exactly one log row for the refused send; Dispose removes it afterwards.
        Assert.Equal(1L, CLng(BD.Valor("SELECT COUNT(*) FROM cptcn_log WHERE descripcion = 'enviado = 0, facturacion@norte.example, Estado Facturas Proveedores'")))
    End Sub
End Class
