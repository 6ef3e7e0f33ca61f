Imports BralaTro

''' <summary>Jobs 20 to 22: Matching_bills, opened from Mail_Files after signing in.</summary>
Public Class MatchingBillsTests
    Inherits ConServidores
    Implements IDisposable

    Private Const Qdoc As String = "/srv/bralatro/historicos/DOC0501/DOC0501.QDOC"
    Private Const QdocRepositorio As String = "/srv-documentos.example/Quantyca/Repositorio/Repositories/CuentaCliente_19593/Documents/DOC0501/DOC0501.QDOC"
    ''' <summary>
    ''' Both QDOC files are read when the instance is built, before the test runs, so Dispose can
    ''' write back their contents.
    ''' </summary>
    Private ReadOnly qdocAntes As String = File.ReadAllText(Qdoc)
    Private ReadOnly qdocRepositorioAntes As String = File.ReadAllText(QdocRepositorio)

    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(Qdoc, qdocAntes)
        File.WriteAllText(QdocRepositorio, qdocRepositorioAntes)
        ' This and the following statements put the seeded invoice number, date and concept back
        ' on the SQL Server rows, and clear the match fields the tests set.
        Sage.Valor("UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [INVOICEHEADER$INVOICENUMBER] = 'F-2026-001', [INVOICEHEADER$INVOICEDATE] = '02/11/2026', [INVOICEHEADER$INVOICECONCEPTO] = NULL WHERE [ID_GENERAL_INDEX] = 501")
        Sage.Valor("UPDATE [Lanrato_19593].[dbo].[CMT_ASIENTO] SET [NUMFACTURA] = 'F-2026-001', [CONCEPTO] = 'Material de oficina', [FECHA] = '02/11/2026', [FECHA_OP] = '02/11/2026', [FECHA_EX] = '02/11/2026' WHERE [GUID_EFF2] = 'DOC0501'")
        ' The statement has no WHERE, so every delivery-note header goes back to not invoiced.
        Sage.Valor("UPDATE [Logic].[dbo].[CabeceraAlbaranProveedor] SET [StatusFacturado] = 0, [SuFacturaNo] = NULL, [DocumentoConta] = NULL")
        Sage.Valor("UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [ACCOUNTING$DOCUMENTDESCRIPTION] = '', [INVOICEHEADER$ANALYTIC03] = NULL")
        ' Removes the statement log rows written by user 1001, so the counts asserted in each test
        ' start from zero.
        BD.Ejecutar("DELETE FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001")
    End Sub

    ''' <summary>
    ''' Single throws unless exactly one Matching_bills window is open after the click.
    ''' </summary>
    Private Shared Function Abrir() As Matching_bills
        Principal().bt_matching.PerformClick()
        Return Application.OpenForms.OfType(Of Matching_bills)().Single()
    End Function

    ''' <summary>
    ''' Returns the index of the first row whose cell in columna reads valor. First throws
    ''' InvalidOperationException when no row matches.
    ''' </summary>
    Private Shared Function Fila(g As DataGridView, columna As String, valor As String) As Integer
        Return g.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(columna).Value) = valor).Index
    End Function

    ''' <summary>Double-clicks the supplier and then its invoice, as the user does.</summary>
    Private Shared Sub ElegirFactura(ventana As Matching_bills, cif As String, documento As String)
        Dim proveedores = Rejilla(ventana, "dtg_proveedores")
        Pulsar(proveedores, "CellDoubleClick", "CIF", Fila(proveedores, "CIF", cif))
        Dim facturas = Rejilla(ventana, "dtg_Facturas_lanrato")
        Pulsar(facturas, "CellDoubleClick", "Documento", Fila(facturas, "Documento", documento))
    End Sub

    ''' <summary>Picks a pending line: select and double-click it, then the add button.</summary>
    Private Shared Sub Anadir(ventana As Matching_bills, indice As Integer)
        Dim pendientes = Rejilla(ventana, "dtg_pedidos_albaranes_sage")
        ' Clears the selection first so that only the given row is selected when the add button
        ' runs.
        pendientes.ClearSelection()
        pendientes.Rows(indice).Selected = True
        Pulsar(pendientes, "CellDoubleClick", "NumeroPedido", indice)
        Control(Of Button)(ventana, "bt_añadir_linea").PerformClick()
    End Sub

    <Fact>
    Public Sub supplier_invoices_and_pending_lines_load_and_lines_are_picked_for_an_invoice()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ElegirFactura(ventana, "B11111111", "260001")
                Assert.Equal("F-2026-001", Control(Of TextBox)(ventana, "tb_num_factura").Text)
                Dim pendientes = Rejilla(ventana, "dtg_pedidos_albaranes_sage")
                ' The invoice's supplier has two pending lines, both on delivery note 6001.
                Assert.Equal({"6001", "6001"}, pendientes.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("NumeroAlbaran").Value)))

                Anadir(ventana, 0)
                Assert.Equal(1, Rejilla(ventana, "dtg_albaranes").RowCount)
                Assert.Equal("5001", Control(Of TextBox)(ventana, "tb_casar_pedido").Text)
                Assert.Equal("PRY001", Control(Of TextBox)(ventana, "tb_casar_proyecto").Text)
                Control(Of Button)(ventana, "bt_vaciar_LAP_seleccionados").PerformClick()
                Assert.Equal(0, Rejilla(ventana, "dtg_albaranes").RowCount)

                ' Orders without delivery note, for a CIF typed in.
                Control(Of RadioButton)(ventana, "rb_todos").Checked = True
                Control(Of TextBox)(ventana, "tb_cif").Text = "B22222222"
                Control(Of Button)(ventana, "bt_ver_datos").PerformClick()
                Assert.Equal({"5002"}, Rejilla(ventana, "dtg_pedidos_albaranes_sage").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("NumeroPedido").Value)))
                Assert.Equal({"260002"}, Rejilla(ventana, "dtg_Facturas_lanrato").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("Documento").Value)))
                ' None of these steps may show a message box.
                Assert.Empty(d.Tomar())
            End Sub)
    End Sub

    <Fact>
    Public Sub match_runs_the_templates_on_sql_server_edits_the_qdoc_and_logs_each_statement()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ElegirFactura(ventana, "B11111111", "260001")
                Anadir(ventana, 0)
                Control(Of Button)(ventana, "bt_cruzar_datos").PerformClick()
                ' A single "Correcto" box, with no error box before it.
                Assert.Equal({"Correcto"}, d.Tomar())
            End Sub)
        ' CONCAT joins the two fields with "|": the description takes the order number and the
        ' analytic takes the project.
        Assert.Equal("PEDIDO 5001|PRY001", CStr(Sage.Valor("SELECT CONCAT([ACCOUNTING$DOCUMENTDESCRIPTION], '|', [INVOICEHEADER$ANALYTIC03]) FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 501")))
        Assert.Equal("F-2026-001|260001|-1", Sage.Albaran("ALB-6001"))
        Assert.Contains("<Analytic03>PRY001</Analytic03>", File.ReadAllText(Qdoc))
        ' Two statements are logged as correct for the one matched line.
        Assert.Equal(2L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001 AND resultado = 'correcto'")))
    End Sub

    <Fact>
    Public Sub match_from_an_excel_file_updates_each_line_and_the_qdoc_of_the_last_of_a_ref()
        ' A new GUID names the workbook, so runs do not clash in the temp folder.
        Dim libro = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Using wb As New ClosedXML.Excel.XLWorkbook()
            Dim hoja = wb.AddWorksheet("Facturas")
            ' A header row, then two lines for the same Ref and invoice. They differ in order,
            ' delivery note and the new project, PRY009.
            Dim filas = {({"Ref", "Nº Pedido cliente", "ID_DOC", "Proyecto", "INVOICENUMBER", "ID_GENERAL_INDEX", "IdAlbaranPro"}),
                         ({"260001", "5001", "DOC0501", "PRY009", "F-2026-001", "501", "ALB-6001"}),
                         ({"260001", "5009", "DOC0501", "PRY009", "F-2026-001", "501", "ALB-6003"})}
            ' ClosedXML counts rows and columns from 1, hence i + 1 and j + 1.
            For i = 0 To filas.Length - 1
                For j = 0 To filas(i).Length - 1
                    hoja.Cell(i + 1, j + 1).Value = filas(i)(j)
                Next
            Next
            wb.SaveAs(libro)
        End Using
        Try
            Dialogos.Probar(
                Sub(d)
                    Dim ventana = Abrir()
                    ' The file dialog that opens takes this path from the queue.
                    d.Entradas.Enqueue(libro)
                    Control(Of Button)(ventana, "bt_cruzar_datos_excel").PerformClick()
                    Assert.Equal({"Proceso terminado correctamente"}, d.Tomar())
                End Sub)
        Finally
            ' Deleted even when Probar rethrows a failure from the form thread.
            File.Delete(libro)
        End Try
        For Each id_albaran In {"ALB-6001", "ALB-6003"}
            Assert.Equal("F-2026-001|260001|-1", Sage.Albaran(id_albaran))
        Next
        ' Both orders of the Ref end up in one description, joined by "-" as in "5001-5009", and
        ' the project comes from the spreadsheet.
        Assert.Equal("PEDIDO 5001-5009|PRY009", CStr(Sage.Valor("SELECT CONCAT([ACCOUNTING$DOCUMENTDESCRIPTION], '|', [INVOICEHEADER$ANALYTIC03]) FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 501")))
        Assert.Contains("<Analytic03>PRY009</Analytic03>", File.ReadAllText(Qdoc))
        ' Four correct statements, where the one-line match above logs two.
        Assert.Equal(4L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001 AND resultado = 'correcto'")))
    End Sub

    <Fact>
    Public Sub invoice_number_edit_after_a_typed_cif_reaches_sql_server()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ' The CIF is typed and loaded with the button instead of double-clicking a
                ' supplier row.
                Control(Of TextBox)(ventana, "tb_cif").Text = "B11111111"
                Control(Of Button)(ventana, "bt_ver_datos").PerformClick()
                Dim facturas = Rejilla(ventana, "dtg_Facturas_lanrato")
                Pulsar(facturas, "CellDoubleClick", "Documento", Fila(facturas, "Documento", "260001"))
                Control(Of Button)(ventana, "bt_editar_num_fatura").PerformClick()
                Control(Of TextBox)(ventana, "tb_num_factura").Text = "F-2026-001C"
                Control(Of Button)(ventana, "bt_guardar_num_fatura").PerformClick()
                ' Empties the collected box texts; their content is not checked here.
                d.Tomar()
            End Sub)
        Assert.Equal("F-2026-001C", CStr(Sage.Valor("SELECT [INVOICEHEADER$INVOICENUMBER] FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 501")))
    End Sub

    <Fact>
    Public Sub invoice_number_and_date_edits_reach_sql_server_and_the_qdoc()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                ElegirFactura(ventana, "B11111111", "260001")
                Control(Of Button)(ventana, "bt_editar_num_fatura").PerformClick()
                Dim numero = Control(Of TextBox)(ventana, "tb_num_factura")
                ' The edit button must enable the number box before the number can be changed.
                Assert.True(numero.Enabled)
                numero.Text = "F-2026-001B"
                Control(Of Button)(ventana, "bt_guardar_num_fatura").PerformClick()

                Control(Of Button)(ventana, "bt_editar_fecha_fatura").PerformClick()
                Control(Of DateTimePicker)(ventana, "dtp_fecha_factura").Value = New Date(2026, 11, 5)
                Dim facturas = Rejilla(ventana, "dtg_Facturas_lanrato")
                ' The saved date goes to the invoice selected in the grid, so its row is selected
                ' first.
                facturas.Rows(Fila(facturas, "Documento", "260001")).Selected = True
                Control(Of Button)(ventana, "bt_guardar_fecha_fatura").PerformClick()
                d.Tomar()
            End Sub)
        ' The concept is rebuilt from the new number and the supplier name, with a trailing space.
        ' The date text puts the day before the month, as the picker value above shows.
        Assert.Equal("F-2026-001B|Fra. F-2026-001B * SUMINISTROS NORTE |05/11/2026", CStr(Sage.Valor("SELECT CONCAT([INVOICEHEADER$INVOICENUMBER], '|', [INVOICEHEADER$INVOICECONCEPTO], '|', [INVOICEHEADER$INVOICEDATE]) FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 501")))
        Assert.Equal("F-2026-001B|05/11/2026|05/11/2026", CStr(Sage.Valor("SELECT CONCAT([NUMFACTURA], '|', [FECHA], '|', [FECHA_EX]) FROM [Lanrato_19593].[dbo].[CMT_ASIENTO] WHERE [GUID_EFF2] = 'DOC0501'")))
        ' The document in the repository path gets the new number and date; the historical QDOC is
        ' not checked here.
        Assert.Contains("<InvoiceNumber>F-2026-001B</InvoiceNumber>", File.ReadAllText(QdocRepositorio))
        Assert.Contains("<InvoiceDate>05/11/2026</InvoiceDate>", File.ReadAllText(QdocRepositorio))
    End Sub
End Class
