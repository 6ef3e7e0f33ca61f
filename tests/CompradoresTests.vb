Imports System.Text
Imports BralaTro

''' <summary>Job 25 (sending): notifying the buyer from Matching_bills through Email_compradores.</summary>
Public Class CompradoresTests
    Inherits ConServidores
    Implements IDisposable

    ''' <summary>
    ''' An uppercase GUID prefix makes the PDF name unique to this instance, so its hash_files row
    ''' and preview file can be deleted by name.
    ''' </summary>
    Private ReadOnly nombre As String = Guid.NewGuid().ToString("N").ToUpper() & "_F-2026-001.pdf"

    ''' <summary>
    ''' Undoes everything that Abrir and a send touch. That covers the hash_files row, the reply
    ''' records of document 260001 by user 1001, the preview file and the QDOC text read at
    ''' construction. It also clears the note column on SQL Server and the executed-update log.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        BD.Ejecutar("DELETE FROM lanrato_uids_email_hash_files WHERE nombre_file = @p0", nombre)
        BD.Ejecutar("DELETE FROM lanrato_respuesta_email WHERE documento = '260001' AND e_crear = 1001")
        File.Delete("/srv/bralatro/previsualizar/" & nombre)
        File.WriteAllText(Qdoc, qdocAntes)
        Sage.Valor("UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [CUSTOM$VARCHAR06P] = NULL WHERE [ID_GENERAL_INDEX] = 501")
        BD.Ejecutar("DELETE FROM lanrato_matching_bills_updates_ejecutados WHERE e_crear = 1001")
    End Sub

    Private Const Qdoc As String = "/srv/bralatro/historicos/DOC0501/DOC0501.QDOC"
    ''' <summary>
    ''' Field initializers run when xUnit builds the instance, so this copy is taken before any test
    ''' changes the file.
    ''' </summary>
    Private ReadOnly qdocAntes As String = File.ReadAllText(Qdoc)

    ''' <summary>The invoice 260001 as downloaded and linked with lanrato, notified from Matching_bills for order 5001.</summary>
    Private Function Abrir() As Email_compradores
        File.WriteAllText("/srv/bralatro/previsualizar/" & nombre, "%PDF-1.4 factura F-2026-001")
        ' The preview file and this hash_files row link the file name to document 260001 and
        ' ID_DOC DOC0501. This is the invoice the matching window is then expected to list.
        BD.Ejecutar("INSERT INTO lanrato_uids_email_hash_files (hash_file, id_list_uid, nombre_file, e_crear, f_crear, ACCOUNTING$DOCUMENTREFNUMBER, ID_DOC) VALUES ('', 0, @p0, 1001, NOW(), '260001', 'DOC0501')", nombre)
        ' Single then requires exactly one Matching_bills window to be open.
        Principal().bt_matching.PerformClick()
        Dim casar = Application.OpenForms.OfType(Of Matching_bills)().Single()
        Dim proveedores = Rejilla(casar, "dtg_proveedores")
        ' A double-click on the CIF cell of supplier B11111111 comes first, because the following
        ' steps look up that supplier's invoice and order rows.
        Pulsar(proveedores, "CellDoubleClick", "CIF", proveedores.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("CIF").Value) = "B11111111").Index)
        Dim facturas = Rejilla(casar, "dtg_Facturas_lanrato")
        facturas.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("Documento").Value) = "260001").Selected = True
        Dim pedidos = Rejilla(casar, "dtg_pedidos_albaranes_sage")
        ' The selection is cleared first, so only order 5001 is selected when the buyer button
        ' runs.
        pedidos.ClearSelection()
        pedidos.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells("NumeroPedido").Value) = "5001").Selected = True
        Control(Of Button)(casar, "bt_comprador_responsable").PerformClick()
        Return Application.OpenForms.OfType(Of Email_compradores)().Single()
    End Function

    <Fact>
    Public Sub buyer_of_the_order_gets_the_notice_with_the_invoice()
        Dim enviados As New Enviados
        Dialogos.Probar(
            Sub(d)
                Dim correo = Abrir()
                Assert.Equal("comprador.uno@empresa.example", correo.tb_para.Text)
                ' Reason 3 fills the subject from its template; the expected text carries invoice,
                ' supplier, document and notice number.
                correo.cb_asunto.SelectedValue = 3
                Assert.Equal("Factura F-2026-001 de SUMINISTROS NORTE SL (260001) 1º aviso", correo.tb_asunto.Text)
                d.Respuesta = DialogResult.Yes
                correo.bt_enviar.PerformClick()
                Assert.Equal("Mensaje enviado correctamente.", d.Tomar().Last())
            End Sub)
        Dim mensaje = enviados.Nuevos().Single()
        Assert.Equal("comprador.uno@empresa.example", mensaje.To.Mailboxes.Single().Address)
        ' The copy addresses are sorted before comparing, so their order in the message does not
        ' matter.
        Assert.Equal({"copia.compras1@empresa.example", "copia.compras2@empresa.example"}, mensaje.Cc.Mailboxes.Select(Function(m) m.Address).OrderBy(Function(a) a))
        Assert.Equal("Factura F-2026-001 de SUMINISTROS NORTE SL (260001) 1º aviso", mensaje.Subject)
        ' The attachment keeps the preview file's full unique name.
        Assert.Equal(nombre, mensaje.Attachments.OfType(Of MimeKit.MimePart)().Single().FileName)
        Assert.Contains("Tiene pendiente de aprobar la factura F-2026-001. Motivo: Pendiente de aprobar.", mensaje.HtmlBody)
        ' The send is recorded for reason 3 with enviado = 1.
        Assert.Equal(1, CInt(BD.Valor("SELECT enviado FROM lanrato_respuesta_email WHERE documento = '260001' AND id_motivo = 3 AND e_crear = 1001")))
        ' The first notice is noted on SQL Server (id_matching 11) and in the QDOC file (12).
        Dim nota = CStr(Sage.Valor("SELECT [CUSTOM$VARCHAR06P] FROM [CuentaCliente_19593].[dbo].[GENERAL_INDEX] WHERE [ID_GENERAL_INDEX] = 501"))
        ' The note begins with a fixed prefix and today's date in dd/MM/yyyy form.
        Assert.StartsWith("FCT. Email a comprador.uno el " & Today.ToString("dd/MM/yyyy"), nota)
        ' The QDOC file must hold exactly the same note inside Varchar06P, so both stores agree.
        Assert.Contains("<Varchar06P>" & nota & "</Varchar06P>", File.ReadAllText(Qdoc))
    End Sub

    <Fact>
    Public Sub one_double_click_removes_the_invoice_attachment()
        Dialogos.Probar(
            Sub(d)
                Dim correo = Abrir()
                ' One double-click on the label showing the invoice number must be enough to
                ' remove it; the next assertion finds no label left.
                DobleClic(correo.tlp_adjuntar_doc.Controls.OfType(Of Label)().Single(Function(l) l.Text = "F-2026-001"))
                Assert.Empty(correo.tlp_adjuntar_doc.Controls.OfType(Of Label)())
            End Sub)
    End Sub
End Class
