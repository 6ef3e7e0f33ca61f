Imports BralaTro

''' <summary>Jobs 17 to 19: Remesas_Pagares, opened from Mail_Files after signing in.</summary>
Public Class RemesasPagaresTests
    Inherits ConServidores
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the class after each test, so this removes the mail log rows with e_crear
    ''' 1001 for both subjects, drops the history copies of B11111111 (rows with f_eliminar set),
    ''' and gives supplier 1 back the email that the email-change test overwrote.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BD.Ejecutar("DELETE FROM lanrato_respuesta_email WHERE e_crear = 1001 AND asunto IN ('Pagarés enviados', 'Abono Factura por Confirming')")
        BD.Ejecutar("DELETE FROM lanrato_proveedores WHERE cif = 'B11111111' AND f_eliminar IS NOT NULL")
        BD.Ejecutar("UPDATE lanrato_proveedores SET e_mail = 'facturacion@norte.example' WHERE id_proveedor = 1")
    End Sub

    Private Shared Function Abrir() As Remesas_Pagares
        Principal().bt_pagares.PerformClick()
        ' Single throws if no Remesas_Pagares opened or if more than one is open, so a window left
        ' over from an earlier step fails the test here.
        Return Application.OpenForms.OfType(Of Remesas_Pagares)().Single()
    End Function

    ''' <summary>Picks the kind (0 pagaré, 1 transfer, 2 confirming) and types its start number or date.</summary>
    Private Shared Sub Elegir(ventana As Remesas_Pagares, tipo As Integer, valor As Object)
        ' Only 0 selects pagaré with a starting number; 1 selects transfer and any other value
        ' selects confirming, and those two share the same date picker.
        Select Case tipo
            Case 0
                ventana.rb_pagare.Checked = True
                ' Control looks the text box up by name inside tlp_valor_inicial and throws unless
                ' exactly one matches.
                Control(Of TextBox)(ventana.tlp_valor_inicial, "tb_n_pagare").Text = CStr(valor)
            Case Else
                If tipo = 1 Then ventana.rb_transferencia.Checked = True Else ventana.rb_confirming.Checked = True
                Control(Of DateTimePicker)(ventana.tlp_valor_inicial, "dtp_fecha_trasferencia").Value = CDate(valor)
        End Select
    End Sub

    ''' <summary>Ticks "enviar" on the supplier of that cif only.</summary>
    Private Shared Sub Marcar(ventana As Remesas_Pagares, cif As String)
        For Each fila As DataGridViewRow In Rejilla(ventana.gb_proveedores, "dtg_proveedores").Rows
            ' Every row is written, True only where the cif matches and False elsewhere, so
            ' earlier marks are cleared.
            fila.Cells("enviar").Value = CStr(fila.Cells("cif").Value) = cif
        Next
    End Sub

    Private Shared Function Columna(g As DataGridView, nombre As String) As List(Of String)
        Return g.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(nombre).Value)).ToList()
    End Function

    <Fact>
    Public Sub listings_of_pagares_transfers_and_confirming_with_the_due_date_filter()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                Elegir(ventana, 0, 5001)
                ventana.bt_filtro_pagares_sage.PerformClick()
                Assert.Equal({"Se muestran los pagares generados desde el número 5001. Proceso terminado."}, d.Tomar())
                ' The grid order is not asserted, so the numbers are sorted before the comparison.
                Assert.Equal({"5001", "5002"}, Columna(Rejilla(ventana.gb_pagares, "dtg_pagares"), "NumeroTalon").OrderBy(Function(t) t))

                ventana.ck_filtro_vencimiento.Checked = True
                ' Checking the due-date filter fills gb_filtro_vencimiento with one button per due
                ' date; two are expected for pagarés from 5001.
                Dim fechas = New Funciones(Nothing, "1001").ObtenerControles(Of Button)(ventana.gb_filtro_vencimiento)
                Assert.Equal(2, fechas.Count)
                Dim enero = fechas.Single(Function(b) CDate(b.Text) = New Date(2027, 1, 15))
                ' Clic sends the button its mouse-down and mouse-up messages rather than calling
                ' PerformClick, so the date is chosen through the same path a real click takes.
                Clic(enero)
                ventana.bt_filtro_pagares_sage.PerformClick()
                Assert.Equal({"5001"}, Columna(Rejilla(ventana.gb_pagares, "dtg_pagares"), "NumeroTalon"))
                ' Unchecked here so the transfer and confirming listings below are not narrowed by
                ' the chosen due date.
                ventana.ck_filtro_vencimiento.Checked = False

                Elegir(ventana, 1, "2026-12-10")
                ventana.bt_filtro_pagares_sage.PerformClick()
                Dim transferencias = Rejilla(ventana.gb_pagares, "dtg_pagares")
                Assert.Equal({"F-2026-002"}, Columna(transferencias, "SuFacturaNo"))
                Assert.Equal({"BANCO UNO"}, Columna(transferencias, "Banco"))

                Elegir(ventana, 2, "2026-12-11")
                ventana.bt_filtro_pagares_sage.PerformClick()
                Assert.Equal({"PE-88"}, Columna(Rejilla(ventana.gb_pagares, "dtg_pagares"), "SuFacturaNo"))
                ' The texts from the last two listings are taken off without being checked.
                d.Tomar()
            End Sub)
    End Sub

    <Fact>
    Public Sub send_list_takes_each_supplier_once_and_the_email_changes_with_history()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                Elegir(ventana, 0, 5001)
                ventana.bt_proveedores_pagares.PerformClick()
                Dim proveedores = Rejilla(ventana.gb_proveedores, "dtg_proveedores")
                ' Both suppliers with pagarés from 5001 are listed, and each cif appears once.
                Assert.Equal({"B11111111", "B22222222"}, Columna(proveedores, "cif").OrderBy(Function(c) c))

                ventana.bt_anadir_proveedor.PerformClick()
                ' Two clicks move the two suppliers into the send list; the assertion below shows
                ' that each lands there once.
                ventana.bt_anadir_proveedor.PerformClick()
                Dim envio = Rejilla(ventana.gb_proveedores_envio, "dtg_proveedores_envio")
                Assert.Equal({"B11111111", "B22222222"}, Columna(envio, "cif").OrderBy(Function(c) c))

                ' Only rows whose eliminar cell is ticked are removed by bt_quitar_proveedor.
                envio.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("cif").Value) = "B22222222").Cells("eliminar").Value = True
                ventana.bt_quitar_proveedor.PerformClick()
                Assert.Equal({"B11111111"}, Columna(Rejilla(ventana.gb_proveedores_envio, "dtg_proveedores_envio"), "cif"))
                ventana.bt_limpiar_envio_pagares.PerformClick()
                Assert.Equal(0, Rejilla(ventana.gb_proveedores_envio, "dtg_proveedores_envio").RowCount)

                Marcar(ventana, "B11111111")
                ' The queued answer is returned to the prompt that bt_cambiar_correo opens, which
                ' is the first of the two texts checked next.
                d.Entradas.Enqueue("nuevo.norte@prueba.example")
                ventana.bt_cambiar_correo.PerformClick()
                Assert.Equal({"Introduce los correos que deseas guardar en la base de datos.", "Se ha modificado el correo"}, d.Tomar())
                Assert.Equal("nuevo.norte@prueba.example", BD.Valor("SELECT e_mail FROM lanrato_proveedores WHERE id_proveedor = 1"))
                ' The live row takes the new email, while the newest row with f_eliminar set keeps
                ' the old one as history.
                Assert.Equal("facturacion@norte.example", BD.Valor("SELECT e_mail FROM lanrato_proveedores WHERE cif = 'B11111111' AND f_eliminar IS NOT NULL ORDER BY id_proveedor DESC LIMIT 1"))

                ' The history copy of the supplier does not list its pagaré twice.
                ventana.bt_filtro_pagares_sage.PerformClick()
                ' Drops the listing's message so only the grid is checked.
                d.Tomar()
                Dim pagares = Rejilla(ventana.gb_pagares, "dtg_pagares")
                Assert.Equal({"5001", "5002"}, Columna(pagares, "NumeroTalon").OrderBy(Function(t) t))
                ' Every listed row for B11111111 shows the new email.
                Assert.Equal({"nuevo.norte@prueba.example"}, pagares.Rows.Cast(Of DataGridViewRow)().Where(Function(r) CStr(r.Cells("CifDni").Value) = "B11111111").Select(Function(r) CStr(r.Cells("E_mail").Value)))
            End Sub)
    End Sub

    <Fact>
    Public Sub a_supplier_with_no_local_row_gets_one_with_its_new_email()
        ' Renaming supplier 2's cif leaves no local row for B22222222, so the change of email has
        ' to insert a new one; the Finally deletes that row and restores the cif.
        BD.Ejecutar("UPDATE lanrato_proveedores SET cif = 'X22222222' WHERE id_proveedor = 2")
        Try
            Dialogos.Probar(
                Sub(d)
                    Dim ventana = Abrir()
                    Elegir(ventana, 0, 5001)
                    ventana.bt_proveedores_pagares.PerformClick()
                    Marcar(ventana, "B22222222")
                    d.Entradas.Enqueue("nuevo.sur@prueba.example")
                    ventana.bt_cambiar_correo.PerformClick()
                    Assert.Equal("Se ha modificado el correo", d.Tomar().Last())
                End Sub)
            ' Checked after Probar returns, against the live row (f_eliminar null) that the change
            ' created.
            Assert.Equal("nuevo.sur@prueba.example", BD.Valor("SELECT e_mail FROM lanrato_proveedores WHERE cif = 'B22222222' AND f_eliminar IS NULL"))
        Finally
            BD.Ejecutar("DELETE FROM lanrato_proveedores WHERE cif = 'B22222222'")
            BD.Ejecutar("UPDATE lanrato_proveedores SET cif = 'B22222222' WHERE id_proveedor = 2")
        End Try
    End Sub

    <Fact>
    Public Sub send_mails_each_supplier_its_pagares_and_its_confirming_with_the_bank()
        ' Created before anything is sent, so Nuevos returns only messages stored during this
        ' test.
        Dim enviados As New Enviados
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                Elegir(ventana, 0, 5001)
                ventana.bt_proveedores_pagares.PerformClick()
                Marcar(ventana, "B11111111")
                ventana.bt_anadir_proveedor.PerformClick()
                ventana.bt_enviar.PerformClick()
                ' Only the supplier marked and added is sent, so one mail out of one marked is
                ' reported.
                Assert.Equal({"Se han enviado correctamente 1 email, de un total de 1 marcados para enviar. Proceso terminado"}, d.Tomar())

                Elegir(ventana, 2, "2026-12-11")
                ventana.bt_proveedores_pagares.PerformClick()
                ' The supplier list is rebuilt for confirming and the send list emptied before
                ' adding, so the pagaré supplier is not sent a second time.
                ventana.bt_limpiar_envio_pagares.PerformClick()
                ventana.bt_anadir_proveedor.PerformClick()
                ventana.bt_enviar.PerformClick()
                Assert.Equal({"Se han enviado correctamente 1 email, de un total de 1 marcados para enviar. Proceso terminado"}, d.Tomar())
            End Sub)
        Dim mensajes = enviados.Nuevos()
        ' Nuevos orders by file name; the pagaré mail is expected first, then the confirming one,
        ' each to a single address.
        Assert.Equal({"facturacion@norte.example", "pedidos@este.example"}, mensajes.Select(Function(m) m.To.Mailboxes.Single().Address))
        Assert.Equal("Pagarés enviados", mensajes(0).Subject)
        ' The body carries today's date formatted dd/MM/yyyy.
        Assert.Contains(" Con fecha " & Today.ToString("dd/MM/yyyy") & " se han enviado los pagarés", mensajes(0).HtmlBody)
        Assert.Contains(">5001</td>", mensajes(0).HtmlBody)
        Assert.Contains(">F-2026-001</td>", mensajes(0).HtmlBody)
        Assert.Equal("Abono Factura por Confirming", mensajes(1).Subject)
        Assert.Contains("mediante confirming (BANCO DOS)", mensajes(1).HtmlBody)
        ' Both sends are logged with enviado = 1 under e_crear 1001, and Dispose deletes those
        ' rows afterwards.
        Assert.Equal(2L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_respuesta_email WHERE e_crear = 1001 AND enviado = 1 AND asunto IN ('Pagarés enviados', 'Abono Factura por Confirming')")))
    End Sub
End Class
