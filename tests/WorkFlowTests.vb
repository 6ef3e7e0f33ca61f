Imports BralaTro

''' <summary>Jobs 26 to 28: WorkFlow and UsuariosSolvirel, with the views copied from SQL Server.</summary>
Public Class WorkFlowTests
    Inherits ConServidores
    Implements IDisposable

    ''' <summary>
    ''' Runs after each test: resets the invoiced status, invoice number and document on every row
    ''' of the delivery-note table, not only the notes a test touched, and removes the match log
    ''' rows with e_crear 1001.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Sage.Valor("UPDATE [Logic].[dbo].[CabeceraAlbaranProveedor] SET [StatusFacturado] = 0, [SuFacturaNo] = NULL, [DocumentoConta] = NULL")
        BD.Ejecutar("DELETE FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001")
    End Sub

    ''' <summary>Pumps the window messages until the condition holds (the first copy runs in the background).</summary>
    Private Shared Sub Esperar(condicion As Func(Of Boolean))
        ' Polls for up to 20 seconds, every 100 ms, pumping messages so the form's background copy
        ' can fill its grid; the final Assert fails the test if the condition still does not hold.
        Dim limite = Now.AddSeconds(20)
        While Not condicion() AndAlso Now < limite
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        End While
        Assert.True(condicion())
    End Sub

    Private Shared Function Abrir() As WorkFlow
        ' Emptying the local copy of the view makes opening the window copy it again from SQL
        ' Server.
        BD.Ejecutar("DELETE FROM lanrato.vw_FacturasPendientesAprobarPorDpto_Facturacion")
        Principal().bt_workflow.PerformClick()
        Dim ventana = Application.OpenForms.OfType(Of WorkFlow)().Single()
        Esperar(Function() Rejilla(ventana, "dtg_workflow").RowCount > 0)
        Return ventana
    End Function

    Private Shared Function Facturas(ventana As WorkFlow, flujo As String) As DataGridView
        Dim flujos = Rejilla(ventana, "dtg_workflow")
        ' Pulsar raises OnCellClick on the single row whose nombre_workflow matches, and that
        ' click fills dtg_Facturas_lanrato with that workflow's invoices.
        Pulsar(flujos, "CellClick", "nombre_workflow", flujos.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("nombre_workflow").Value) = flujo).Index)
        Return Rejilla(ventana, "dtg_Facturas_lanrato")
    End Function

    <Fact>
    Public Sub workflow_copies_the_view_lists_workflows_and_sums_invoices_sharing_a_ref()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                Assert.Equal(4L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato.vw_FacturasPendientesAprobarPorDpto_Facturacion")))
                ' Each row is read as "name|count": two invoices under Compras and one under
                ' Obras.
                Assert.Equal({"Compras|2", "Obras|1"}, Rejilla(ventana, "dtg_workflow").Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells("nombre_workflow").Value & "|" & r.Cells("num_facturas").Value))
                Assert.Equal({"Aprobacion Automatica"}, Rejilla(ventana, "dtg_workflow_automatica").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("nombre_workflow").Value)))

                Dim lista = Facturas(ventana, "Compras")
                Assert.Equal({"ALB-6001", "ALB-6003"}, lista.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("IdAlbaranPro").Value)).OrderBy(Function(a) a))
                ' Clicking the REF cell of the first invoice fills gb_resumen_ref_duplicada; the
                ' totals 1000 and 1210 are expected among its text boxes, formatted N2 in the
                ' current culture.
                Pulsar(lista, "CellClick", "REF", 0)
                Dim resumen = Control(Of GroupBox)(ventana, "gb_resumen_ref_duplicada")
                Dim cifras = New Funciones(Nothing, "1001").ObtenerControles(Of TextBox)(resumen).Select(Function(t) t.Text).ToList()
                Assert.Contains(CDec(1000).ToString("N2"), cifras)
                Assert.Contains(CDec(1210).ToString("N2"), cifras)
                Assert.Empty(d.Tomar())
            End Sub)
    End Sub

    <Fact>
    Public Sub workflow_match_runs_the_templates_on_sql_server_for_each_delivery_note_and_logs_them()
        Dialogos.Probar(
            Sub(d)
                Dim ventana = Abrir()
                Dim lista = Facturas(ventana, "Compras")
                For Each fila As DataGridViewRow In lista.Rows
                    ' Every row is selected so the match runs for both delivery notes of Compras.
                    fila.Selected = True
                Next
                Control(Of Button)(ventana, "bt_matching").PerformClick()
                Assert.Equal({"Correcto"}, d.Tomar())
            End Sub)
        For Each id_albaran In {"ALB-6001", "ALB-6003"}
            ' The SQL Server helper returns a note's fields joined by "|"; each selected note must
            ' end with the same three values.
            Assert.Equal("F-2026-001|R-1001|-1", Sage.Albaran(id_albaran))
        Next
        ' ALB-6002 does not belong to Compras and must keep StatusFacturado at 0.
        Assert.Equal(0L, CLng(Sage.Valor("SELECT COUNT(*) FROM [Logic].[dbo].[CabeceraAlbaranProveedor] WHERE [IdAlbaranPro] = 'ALB-6002' AND [StatusFacturado] <> 0")))
        ' One log row per delivery note, marked correcto, whose stored SQL names the delivery-note
        ' table.
        Assert.Equal(2L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001 AND resultado = 'correcto' AND sql_ LIKE '%CabeceraAlbaranProveedor%'")))
    End Sub

    <Fact>
    Public Sub users_window_copies_the_buyers_view_and_lists_the_signers()
        ' Emptying the local buyers view makes the window copy it again when it opens.
        BD.Ejecutar("DELETE FROM lanrato.vw_FacturasPendientesAprobarCompradores")
        Dialogos.Probar(
            Sub(d)
                Principal().bt_usuarios.PerformClick()
                Dim ventana = Application.OpenForms.OfType(Of UsuariosSolvirel)().Single()
                Assert.Equal({"comprador.dos@empresa.example", "comprador.uno@empresa.example"}, Rejilla(ventana, "dtg_usuarios").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("WFSigner").Value)))
                Assert.Empty(d.Tomar())
            End Sub)
        ' Checked once the dialogs are closed: three rows were copied into the local view.
        Assert.Equal(3L, CLng(BD.Valor("SELECT COUNT(*) FROM lanrato.vw_FacturasPendientesAprobarCompradores")))
    End Sub
End Class
