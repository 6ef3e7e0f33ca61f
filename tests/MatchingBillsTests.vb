Imports BralaTro

''' <summary>Jobs 20 to 22: Matching_bills, opened from Mail_Files after signing in.</summary>
Public Class MatchingBillsTests
    Inherits ConServidores
    Implements IDisposable

    Private Const Qdoc As String = "/srv/bralatro/historicos/DOC0501/DOC0501.QDOC"
    Private ReadOnly qdocAntes As String = File.ReadAllText(Qdoc)

    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(Qdoc, qdocAntes)
        Sage.Valor("UPDATE [Logic].[dbo].[CabeceraAlbaranProveedor] SET [StatusFacturado] = 0, [SuFacturaNo] = NULL, [DocumentoConta] = NULL")
        Sage.Valor("UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [ACCOUNTING$DOCUMENTDESCRIPTION] = '', [INVOICEHEADER$ANALYTIC03] = NULL")
        BD.Ejecutar("DELETE FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001")
    End Sub

    Private Shared Function Abrir() As Matching_bills
        Principal().bt_matching.PerformClick()
        Return Application.OpenForms.OfType(Of Matching_bills)().Single()
    End Function

    Private Shared Function Control(Of T As Control)(ventana As Form, nombre As String) As T
        Return New Funciones(Nothing, "1001").ObtenerControles(Of T)(ventana).First(Function(c) c.Name = nombre)
    End Function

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
                Assert.Equal({"Correcto"}, d.Tomar())
            End Sub)
        Assert.Equal("PEDIDO 5001|PRY001", CStr(Sage.Valor("SELECT CONCAT([ACCOUNTING$DOCUMENTDESCRIPTION], '|', [INVOICEHEADER$ANALYTIC03]) FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 501")))
        Assert.Equal("F-2026-001|260001|-1", CStr(Sage.Valor("SELECT CONCAT([SuFacturaNo], '|', [DocumentoConta], '|', [StatusFacturado]) FROM [Logic].[dbo].[CabeceraAlbaranProveedor] WHERE [IdAlbaranPro] = 'ALB-6001'")))
        Assert.Contains("<Analytic03>PRY001</Analytic03>", File.ReadAllText(Qdoc))
        Assert.Equal(2L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001 AND resultado = 'correcto'")))
    End Sub
End Class
