Imports ClosedXML.Excel
Imports BralaTro

''' <summary>Rules that need no server.</summary>
Public Class ReglasTests

    ''' <summary>
    ''' One instance serves every test in the class, built with an empty list and "1"; each rule
    ''' tested here runs on strings, tables or a file and needs no server.
    ''' </summary>
    Private ReadOnly f As New Funciones(New ArrayList, "1")

    <Fact>
    Public Sub from_limpio_toma_la_direccion_entre_angulos()
        ' The address inside the angle brackets is kept, and the display name and its quotes are
        ' dropped; an address with no brackets comes back unchanged.
        Assert.Equal("facturas@proveedor.example", f.from_limpio("""Proveedor SA"" <facturas@proveedor.example>"))
        Assert.Equal("facturas@proveedor.example", f.from_limpio("facturas@proveedor.example"))
    End Sub

    <Fact>
    Public Sub normalizar_nombre_fichero_cambia_los_caracteres_especiales()
        ' With tipo 0, each of backslash, slash, question mark and colon becomes an underscore,
        ' and the extension is kept.
        Assert.Equal("a_b_c_d_e.pdf", f.normalizar_nombre_fichero("a\b/c?d:e.pdf", 0))
        ' The angle brackets are replaced only for file names (tipo 1).
        Assert.Equal("<x>.pdf", f.normalizar_nombre_fichero("<x>.pdf", 0))
        Assert.Equal("_x_.pdf", f.normalizar_nombre_fichero("<x>.pdf", 1))
    End Sub

    <Fact>
    Public Sub un_campo_vacio_que_recibe_valor_es_un_cambio()
        Dim tipos As New Hashtable From {{"e_mail", "varchar"}}
        ' Funciones and Consultas each have their own valores_after, so the loop holds both to the
        ' same rule: an empty old value that gets a non-empty new one on update yields exactly one
        ' difference, whose "cambio" is the text "True".
        For Each diferencias In {f.valores_after(tipos, New Hashtable From {{"e_mail", ""}}, New Hashtable From {{"e_mail", "a@b.example"}}, "update"),
                                 New Consultas(New ArrayList, "1").valores_after(tipos, New Hashtable From {{"e_mail", ""}}, New Hashtable From {{"e_mail", "a@b.example"}}, "update")}
            Assert.Equal("True", diferencias.Single()("cambio"))
        Next
    End Sub

    <Fact>
    Public Sub convertir_dato_guarda_la_hora_y_el_punto_decimal()
        For Each conversor In {Function(v As String, t As String) f.convertir_dato(v, t), Function(v As String, t As String) New Consultas(New ArrayList, "1").convertir_dato(v, t)}
            ' Date.ToString uses the current culture, so the converter must parse that text back
            ' and write it quoted in year-month-day order with the seconds kept; a time value is
            ' quoted as it comes.
            Assert.Equal("'2026-12-15 10:30:05'", conversor(New Date(2026, 12, 15, 10, 30, 5).ToString(), "timestamp"))
            Assert.Equal("'10:30:05'", conversor("10:30:05", "time"))
            ' Under a culture with a decimal comma, (1.5).ToString() gives "1,5"; the converter
            ' must still emit "1.5", unquoted, for a double column.
            Assert.Equal("1.5", conversor((1.5).ToString(), "double"))
        Next
    End Sub

    <Fact>
    Public Sub leer_excel_acumula_los_pedidos_de_una_misma_ref()
        ' A fresh GUID name keeps concurrent runs from sharing a workbook; the Finally below
        ' deletes it even when an assertion fails.
        Dim fichero = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        Using wb As New XLWorkbook()
            Dim ws = wb.AddWorksheet("Facturas")
            ws.Cell(1, 1).Value = "Ref"
            ws.Cell(1, 2).Value = "Nº Pedido cliente"
            ws.Cell(1, 3).Value = "Importe"
            ' Three rows share ref R1 and one has R2, so accumulation within a ref and a reset at
            ' the next ref can both be seen.
            Dim filas = {({"R1", "P1", "10"}), ({"R1", "P2", "20"}), ({"R1", "P4", "40"}), ({"R2", "P3", "30"})}
            For i = 0 To filas.Length - 1
                For j = 0 To 2
                    ws.Cell(i + 2, j + 1).Value = filas(i)(j)
                Next
            Next
            wb.SaveAs(fichero)
        End Using
        Try
            Dim lineas = New Formatos_Excel(New ArrayList, "1").leer_excel(fichero)
            ' The output keeps one line per input row, not one per ref.
            Assert.Equal(4, lineas.Count)
            Assert.Equal("sage", lineas(0)("destino"))
            Assert.Equal("P1", lineas(0)("Nº Pedido cliente"))
            Assert.Equal("sage", lineas(1)("destino"))
            ' Order numbers build up along the ref: P1, then P1-P2, then P1-P2-P4 on the third R1
            ' row.
            Assert.Equal("P1-P2", lineas(1)("Nº Pedido cliente"))
            ' The destino value changes on the third R1 row and the R2 row carries that later
            ' value too, while its order list starts over at P3.
            Assert.Equal("ubycuo", lineas(2)("destino"))
            Assert.Equal("P1-P2-P4", lineas(2)("Nº Pedido cliente"))
            Assert.Equal("ubycuo", lineas(3)("destino"))
            Assert.Equal("P3", lineas(3)("Nº Pedido cliente"))
            Assert.Equal("30", lineas(3)("Importe"))
        Finally
            File.Delete(fichero)
        End Try
    End Sub
End Class
