' Event handlers and helpers that style DataGridView controls after data binding, hide and reorder
' their columns, highlight rows, keep "importar" ticks and counters in step with a sibling grid
' named dtg_ficheros, and find and open the document file behind a row. The constructor reads
' three folder settings from lanrato_configuracion for one mail account, and those fields drive
' obtener_ruta. Opening a document runs dgv_ver_documento, then NombreColumnaFichero, obtener_ruta
' and EnumerarRutasPrevisualizar, and ends in Clase_VisorPDF.abrir_doc. Several handlers find
' other controls on the grid's form by exact name through Funciones.ObtenerControles, so the form
' must host those names. Most handlers swallow exceptions, so a missing column or control leaves
' the grid partly updated with no message.
Imports MySql.Data.MySqlClient
Imports System.ComponentModel
Imports System.Threading
''' <summary>
''' The Subs take the sender and argument types of DataGridView events, so each one can serve as a
''' handler for the matching grid event.
''' </summary>
Public Class Formatos_dtg    
    ''' <summary>
    ''' _auth_id and _permisos are handed to each Funciones and Clase_VisorPDF instance created
    ''' here.
    ''' </summary>
    Public _auth_id As String
    Public _permisos As ArrayList
    ''' <summary>
    ''' Base folder for the first lookup in obtener_ruta; when it is Nothing,
    ''' EnumerarRutasPrevisualizar treats it as an empty string.
    ''' </summary>
    Dim ruta_previsualizar As String
    ''' <summary>
    ''' Stored with every "yyyy" already replaced by the current year, so obtener_ruta queries the
    ''' raw setting again to substitute a year the user types.
    ''' </summary>
    Dim ruta_destino_ficheros As String
    ''' <summary>
    ''' Root folder for the last fallback in obtener_ruta, the &lt;id_doc&gt;.bin file.
    ''' </summary>
    Dim ruta_ficheros_historicos As String
    ''' <summary>
    ''' Selects the lanrato_configuracion row, here and in obtener_ruta.
    ''' </summary>
    Dim id_cuenta_mail_solvirel As Integer
    ''' <summary>
    ''' All three settings are read once, so later changes to the configuration row only apply to a
    ''' new instance.
    ''' </summary>
    Public Sub New(permisos As ArrayList, _auth_id As String, ByVal id_cuenta_mail_solvirel As Integer)
        _permisos = permisos
        Me._auth_id = _auth_id
        Me.id_cuenta_mail_solvirel = id_cuenta_mail_solvirel
        Dim conf As New Funciones(_permisos, _auth_id)
        Me.ruta_previsualizar = conf.consulta_string("SELECT ruta_previsualizar FROM lanrato_configuracion WHERE f_eliminar IS NULL AND id_cuenta_mail_solvirel = " & id_cuenta_mail_solvirel, "ruta_previsualizar")
        ' Replace swaps every "yyyy" anywhere in the text, unlike obtener_ruta, which only swaps a
        ' whole folder segment such as "\yyyy\".
        Me.ruta_destino_ficheros = conf.consulta_string("SELECT ruta_destino_ficheros FROM lanrato_configuracion WHERE f_eliminar IS NULL AND id_cuenta_mail_solvirel = " & id_cuenta_mail_solvirel, "ruta_destino_ficheros").Replace("yyyy", Int(Year(Now)))
        Me.ruta_ficheros_historicos = conf.consulta_string("SELECT ruta_ficheros_historicos FROM lanrato_configuracion WHERE f_eliminar IS NULL AND id_cuenta_mail_solvirel = " & id_cuenta_mail_solvirel, "ruta_ficheros_historicos")
    End Sub

    ''' <summary>
    ''' TryCast leaves a sender that is not a grid untouched; the other styling handlers take a
    ''' typed DataGridView instead.
    ''' </summary>
    Sub dgv_DataBindingComplete_solo_alternar_color_filas(sender As Object, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As DataGridView = TryCast(sender, DataGridView)
        If Not dgv Is Nothing Then
            Try
                'Fijamos el estilo del borde de las celdas
                dgv.CellBorderStyle = DataGridViewCellBorderStyle.Raised
                'Fijamos el estilo de alineación del dgv
                dgv.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                'alternamos el color de las filas
                For Each dgr As DataGridViewRow In dgv.Rows
                    ' Row parity comes from the last digit of the index: index 20 ends in "0",
                    ' which the string contains, so it is LightGray; index 13 ends in "3", so it
                    ' is WhiteSmoke. The comma in the string can never be a last digit.
                    If "0,2,4,6,8".Contains(dgr.Index.ToString().Substring(dgr.Index.ToString().Length() - 1, 1)) Then
                        dgr.DefaultCellStyle.BackColor = Color.LightGray
                    Else
                        dgr.DefaultCellStyle.BackColor = Color.WhiteSmoke
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same borders, alignment and parity colouring as the handler above, without the TryCast
    ''' guard.
    ''' </summary>
    Sub dgv_DataBindingComplete_dtg_pedidos_albaranes_sage(sender As DataGridView, e As DataGridViewBindingCompleteEventArgs)
        Try
            'Fijamos el estilo del borde de las celdas
            sender.CellBorderStyle = DataGridViewCellBorderStyle.Raised
            'Fijamos el estilo de alineación del dgv
            sender.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            'alternamos el color de las filas
            For Each dgr As DataGridViewRow In sender.Rows
                If "0,2,4,6,8".Contains(dgr.Index.ToString().Substring(dgr.Index.ToString().Length() - 1, 1)) Then
                    dgr.DefaultCellStyle.BackColor = Color.LightGray
                Else
                    dgr.DefaultCellStyle.BackColor = Color.WhiteSmoke
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Colours rows as above, then hides the NumeroAlbaran, orden and IdAlbaranPro columns; hidden
    ''' columns still keep their values for code that reads them.
    ''' </summary>
    Sub dgv_DataBindingComplete_albaranes_a_casar_sage(sender As DataGridView, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As New DataGridView
        dgv = sender
        Try
            'Fijamos el estilo del borde de las celdas
            dgv.CellBorderStyle = DataGridViewCellBorderStyle.Raised
            'Fijamos el estilo de alineación del dgv
            dgv.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            'alternamos el color de las filas
            For Each dgr As DataGridViewRow In dgv.Rows
                If "0,2,4,6,8".Contains(dgr.Index.ToString().Substring(dgr.Index.ToString().Length() - 1, 1)) Then
                    dgr.DefaultCellStyle.BackColor = Color.LightGray
                Else
                    dgr.DefaultCellStyle.BackColor = Color.WhiteSmoke
                End If
            Next

            For Each c As DataGridViewColumn In dgv.Columns
                If c.Name = "NumeroAlbaran" Or c.Name = "orden" Or c.Name = "IdAlbaranPro" Then
                    c.Visible = False
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    Sub dgv_DataBindingComplete_columnas_string(sender As DataGridView, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As New DataGridView
        dgv = sender
        Try
            For Each c As DataGridViewColumn In dgv.Columns
                If c.Name = "NumeroPedido" Or c.Name = "NumeroAlbaran" Then
                    Dim tipos_string = From i As String In dgv.Columns
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' cod_list_uid stays readable after hiding, which dgv_seleccionar_files and
    ''' crear_dtg_checkcolum rely on to match rows with dtg_ficheros.
    ''' </summary>
    Sub dgv_DataBindingComplete_ocultar_id(sender As DataGridView, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As New DataGridView
        dgv = sender
        Try
            For Each c As DataGridViewColumn In dgv.Columns
                If c.Name = "cod_list_uid" Or c.Name = "hash_file" Then
                    c.Visible = False
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into an empty string, so null cells never match; a
    ''' grid with no Anulado column throws on its first row, and no row gets the strike-through.
    ''' </summary>
    Sub dgv_DataBindingComplete_empleado_anulado(sender As DataGridView, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As New DataGridView
        dgv = sender
        Try
            For Each fila As DataGridViewRow In dgv.Rows
                If Convert.ToString(fila.Cells("Anulado").Value) = "Anulado" Then
                    fila.DefaultCellStyle.Font = New Font(FontFamily.GenericSansSerif, 8, FontStyle.Strikeout)
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Hides the guid_wf column.
    ''' </summary>
    Sub dgv_DataBindingComplete_workflow_individuales(sender As Object, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As DataGridView = TryCast(sender, DataGridView)
        If Not dgv Is Nothing Then
            Try
                For Each c As DataGridViewColumn In dgv.Columns
                    If c.Name = "guid_wf" Then
                        c.Visible = False
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only the first non-empty value among DataPropertyName, Name and HeaderText is compared,
    ''' ignoring case. A column bound to "ref" and named "Column1" matches "REF", but a column named
    ''' "REF" and bound to "x" does not.
    ''' </summary>
    Private Function Columna_factura_workflow_coincide(ByVal col As DataGridViewColumn, ByVal claveCampo As String) As Boolean
        Dim campo As String = col.DataPropertyName
        If String.IsNullOrEmpty(campo) Then
            campo = col.Name
        End If
        If String.IsNullOrEmpty(campo) Then
            campo = col.HeaderText
        End If
        Return String.Equals(campo, claveCampo, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Keys are tried in the order given and the first matching column wins, so earlier keys take
    ''' priority; empty keys are skipped, and Nothing means no key matched.
    ''' </summary>
    Private Function Primera_columna_factura_workflow(ByVal dtg As DataGridView, ByVal ParamArray claves As String()) As DataGridViewColumn
        For Each clave As String In claves
            If String.IsNullOrEmpty(clave) Then
                Continue For
            End If
            For Each col As DataGridViewColumn In dtg.Columns
                If Columna_factura_workflow_coincide(col, clave) Then
                    Return col
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one ordered list of every column: listed visible columns, then listed hidden ones,
    ''' then all others. Each list position becomes that column's DisplayIndex.
    ''' </summary>
    Private Sub AplicarLayoutWorkflowFacturasLanrato(ByVal dtg As DataGridView)
        ' A grid with no columns yet, for example before binding has produced any, is left alone.
        If dtg Is Nothing OrElse dtg.IsDisposed OrElse dtg.Columns.Count = 0 Then
            Return
        End If

        ' The array order is the left-to-right display order. A name with no matching column is
        ' skipped, so the columns after it move one place left.
        Dim columnasVisibles() As String = {"REF", "COMENT", "ALBARAN", "PROVEEDOR", "NETO_UB", "BaseImponible", "TOTAL_UB", "Importeliquido", "diferencia", "FECHA", "PROYECTO", "PROYECTO_UB", "iguales", "CifDni", "CIF_UB", "igualesP", "NumeroAlbaran", "PEDIDO", "EJERCICIO", "NUM_FACTURA", "ObservacionesFactura", "CP_Numero_Factura_Lanrato"}
        Dim columnasOcultas() As String = {"ID_DOC", "ID_CUSTOM", "ID_GENERAL_INDEX", "ACCOUNTING$COMPANYNAME", "PARTIES$TERCEROVATID", "WORKFLOWSTAGE$WFGUID", "WORFLOWSTAGE$WFGUID", "WORKFLOWSTAGE$WFSTAGE", "WORKFLOWSTAGE$WFSIGNER", "WORKFLOWSTAGE$WFSENDEMAIL", "WORKFLOWSTAGE$WFDOCUMENTSTATE", "WORKFLOWSTAGE$WFINVOICEVERIFICATION", "ACCOUNTING$ACCOUNTINGSTATUS", "IdAlbaranPro", "nombre_workflow", "nombre_etapa", "orden_aprobador", "rn"}

        Dim ordenVisible As New List(Of DataGridViewColumn)
        ' aplicadas keeps a column from being placed twice when two keys resolve to the same
        ' column, or when it shows up again in the catch-all pass.
        Dim aplicadas As New HashSet(Of DataGridViewColumn)

        For Each clave As String In columnasVisibles
            Dim col As DataGridViewColumn = Primera_columna_factura_workflow(dtg, clave)
            If col Is Nothing OrElse aplicadas.Contains(col) Then
                Continue For
            End If
            col.Visible = True
            ordenVisible.Add(col)
            aplicadas.Add(col)
        Next

        For Each clave As String In columnasOcultas
            Dim col As DataGridViewColumn = Primera_columna_factura_workflow(dtg, clave)
            If col Is Nothing OrElse aplicadas.Contains(col) Then
                Continue For
            End If
            col.Visible = False
            ordenVisible.Add(col)
            aplicadas.Add(col)
        Next

        ' Any column named in neither list is hidden and placed last, so new fields in the bound
        ' data stay out of sight by default.
        For Each col As DataGridViewColumn In dtg.Columns
            If aplicadas.Contains(col) Then
                Continue For
            End If
            col.Visible = False
            ordenVisible.Add(col)
            aplicadas.Add(col)
        Next

        dtg.SuspendLayout()
        Try
            ' Frozen is cleared on all columns first, so frozen columns cannot hold their places
            ' at the left against the new order.
            For Each col As DataGridViewColumn In dtg.Columns
                col.Frozen = False
            Next
            ' Working from last to first, the columns not yet placed always fill positions 0 to i,
            ' so moving one to i only shifts other unplaced columns and never disturbs those
            ' already set above i.
            For i As Integer = ordenVisible.Count - 1 To 0 Step -1
                ordenVisible(i).DisplayIndex = i
            Next
        Finally
            ' ResumeLayout(True) runs the pending layout at once, so the new order shows without
            ' waiting for another layout pass.
            dtg.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Marks rows with non-blank ObservacionesFactura text. Because Or evaluates both sides, the
    ''' CP_Numero_Factura_Lanrato column must also exist. A cell whose Value is Nothing throws on
    ''' ToString, and the Catch then ends the loop for the remaining rows.
    ''' </summary>
    Sub dgv_DataBindingComplete_marcar_comentarios(sender As DataGridView, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As New DataGridView
        dgv = sender
        Try
            For Each filas As DataGridViewRow In dgv.Rows
                If filas.Cells("ObservacionesFactura").Value.ToString.Trim.Length > 0 Or filas.Cells("CP_Numero_Factura_Lanrato").Value.ToString.Trim.Length < 0 Then
                    filas.DefaultCellStyle.BackColor = Color.Yellow
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Marks a row only when ProformaPdt, trimmed, is exactly "Si"; a missing column or Nothing
    ''' value ends the loop through the Catch.
    ''' </summary>
    Sub dgv_DataBindingComplete_marcar_proforma_matching(sender As DataGridView, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As New DataGridView
        dgv = sender
        Try
            For Each filas As DataGridViewRow In dgv.Rows
                If filas.Cells("ProformaPdt").Value.ToString.Trim = "Si" Then
                    filas.DefaultCellStyle.BackColor = Color.Yellow
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The column layout is queued to run after this event returns, rather than applied inside the
    ''' binding-complete event. The handler tries the form's BeginInvoke first, then the grid's,
    ''' then the current SynchronizationContext, and runs it directly only when none of these is
    ''' available.
    ''' </summary>
    Sub dgv_DataBindingComplete_workflowfacturas_lanrato(sender As Object, e As DataGridViewBindingCompleteEventArgs)
        Dim dgv As DataGridView = TryCast(sender, DataGridView)
        If dgv Is Nothing OrElse dgv.IsDisposed Then
            Return
        End If

        ' The lambda checks IsDisposed again, because the grid can be disposed between queuing and
        ' running.
        Dim layoutAction As New MethodInvoker(Sub()
                                                   If Not dgv.IsDisposed Then
                                                       Try
                                                           AplicarLayoutWorkflowFacturasLanrato(dgv)
                                                       Catch
                                                       End Try
                                                   End If
                                               End Sub)

        ' FindForm returns Nothing while the grid is not yet on a form, so its direct parent is
        ' used as the invoking control.
        Dim container As Control = dgv.FindForm()
        If container Is Nothing Then
            container = dgv.Parent
        End If

        Try
            ' BeginInvoke needs a created window handle, hence the IsHandleCreated checks before
            ' each call.
            If container IsNot Nothing AndAlso container.IsHandleCreated Then
                container.BeginInvoke(layoutAction)
            ElseIf dgv.IsHandleCreated Then
                dgv.BeginInvoke(layoutAction)
            Else
                ' No handle anywhere: post to the UI context if there is one; otherwise apply the
                ' layout synchronously on this thread.
                Dim context As SynchronizationContext = SynchronizationContext.Current
                If context IsNot Nothing Then
                    context.Post(Sub(state) EjecutarLayoutWorkflowFacturasDiferido(dgv, layoutAction), Nothing)
                Else
                    EjecutarLayoutWorkflowFacturasDiferido(dgv, layoutAction)
                End If
            End If
        Catch
            ' If queuing threw, one more attempt posts to the current context; when there is none,
            ' the layout is skipped for this binding.
            Try
                Dim context As SynchronizationContext = SynchronizationContext.Current
                If context IsNot Nothing Then
                    context.Post(Sub(state) EjecutarLayoutWorkflowFacturasDiferido(dgv, layoutAction), Nothing)
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Shared helper that skips a disposed grid and swallows any exception from the layout action.
    ''' </summary>
    Private Shared Sub EjecutarLayoutWorkflowFacturasDiferido(ByVal dtg As DataGridView, ByVal accion As MethodInvoker)
        If dtg Is Nothing OrElse dtg.IsDisposed Then
            Return
        End If
        Try
            accion.Invoke()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Finds dtg_ficheros on the same form, recolours its rows by parity, and paints PaleGreen
    ''' every row sharing the clicked row's cod_list_uid. Without that control, the placeholder
    ''' empty grid makes the loop do nothing; a header click with RowIndex -1 throws, and the Catch
    ''' ignores it.
    ''' </summary>
    Sub dgv_seleccionar_files(sender As DataGridView, e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim funciones As New Funciones(_permisos, _auth_id)
        Dim dgv As New DataGridView
        dgv = sender
        Dim frm As New Form
        frm = dgv.FindForm()
        Dim dgv_ficheros As New DataGridView
        For Each ctr As Control In funciones.ObtenerControles(Of DataGridView)(frm)
            If ctr.Name = "dtg_ficheros" Then
                dgv_ficheros = CType(ctr, DataGridView)
                Exit For
            End If
        Next
        Try
            Dim id_unico As String = dgv.Rows(e.RowIndex).Cells("cod_list_uid").Value
            For Each dgvr As DataGridViewRow In dgv_ficheros.Rows
                If "0,2,4,6,8".Contains(dgvr.Index.ToString().Substring(dgvr.Index.ToString().Length() - 1, 1)) Then
                    dgvr.DefaultCellStyle.BackColor = Color.LightGray
                Else
                    dgvr.DefaultCellStyle.BackColor = Color.WhiteSmoke
                End If
                ' Runs after the parity colour, so matching rows end up green whatever their
                ' index.
                If dgvr.Cells("cod_list_uid").Value = id_unico Then
                    dgvr.DefaultCellStyle.BackColor = Color.PaleGreen
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds up to three spellings of ruta_previsualizar plus the name, dropping duplicates and
    ''' keeping order, so item 0 is always the Path.Combine form. With base "C:\prev\" all three
    ''' give "C:\prev\a.pdf" and one candidate remains; with base "C:\prev" the plain concatenation
    ''' gives "C:\preva.pdf" as a second candidate.
    ''' </summary>
    Private Function EnumerarRutasPrevisualizar(ByVal fichero As String) As List(Of String)
        Dim nombre As String = fichero.Trim()
        Dim candidatas As New List(Of String)
        Dim baseDir As String = If(ruta_previsualizar, "")
        Dim baseTrim As String = baseDir.TrimEnd("\"c).TrimEnd("/"c)
        ' Path.Combine returns the name alone when it is already a rooted path, and the name alone
        ' when the base is empty.
        Dim viaCombine As String = IO.Path.Combine(baseTrim, nombre)
        Dim viaConcat As String = baseDir & nombre
        Dim viaManual As String = If(baseTrim.Length > 0, baseTrim & "\" & nombre, nombre)
        If Not candidatas.Contains(viaCombine) Then
            candidatas.Add(viaCombine)
        End If
        If Not candidatas.Contains(viaConcat) Then
            candidatas.Add(viaConcat)
        End If
        If Not candidatas.Contains(viaManual) Then
            candidatas.Add(viaManual)
        End If

        Return candidatas
    End Function
    ''' <summary>
    ''' localiza la columna del grid que almacena el nombre del fichero adjunto.
    ''' </summary>
    Private Function NombreColumnaFichero(ByVal dgv As DataGridView) As String
        ' Columns.Contains checks the column Name. The loop also accepts a case-insensitive
        ' DataPropertyName match and returns that column's Name, because the caller indexes Cells
        ' by name.
        If dgv.Columns.Contains("nombre_file") Then
            Return "nombre_file"
        End If
        For Each c As DataGridViewColumn In dgv.Columns
            If String.Equals(c.DataPropertyName, "nombre_file", StringComparison.OrdinalIgnoreCase) Then
                Return c.Name
            End If
            If String.Equals(c.Name, "nombre_file", StringComparison.OrdinalIgnoreCase) Then
                Return c.Name
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' traduce el nombre de un fichero a su ruta local según ruta_previsualizar; si no existe, la busca en los ficheros de años anteriores.
    ''' </summary>
    Function obtener_ruta(ByVal fichero As String, ByVal id_doc As String) As String
        ' A blank name returns "" before any prompt; otherwise previsualizar candidates come
        ' first, then the year folder, then the .bin fallback. The last path built is returned
        ' even if it does not exist, so the caller must check it.
        Dim funciones As New Funciones(_permisos, _auth_id)
        If String.IsNullOrWhiteSpace(fichero) Then
            Return ""
        End If
        Dim nombre As String = fichero.Trim()

        ' candidatas completas dentro de ruta_previsualizar
        For Each candidata As String In EnumerarRutasPrevisualizar(nombre)
            If IO.File.Exists(candidata) Then
                Return candidata
            End If
        Next

        ' no existe en ruta_previsualizar: escenario históricas (yyyy cambiado por año).
        Dim rutaFile As String = EnumerarRutasPrevisualizar(nombre)(0)
        Dim rut As String = funciones.consulta_string("SELECT ruta_destino_ficheros FROM lanrato_configuracion WHERE f_eliminar IS NULL AND id_cuenta_mail_solvirel = " & id_cuenta_mail_solvirel, "ruta_destino_ficheros")
        ' Cancelling the prompt returns an empty string, which fails the four-character check and
        ' ends the search with "".
        Dim anio As String = InputBox("Introduce el año de la factura buscada", "Año Factura", Int(Year(Now)))
        If anio.Length <> 4 Or Not IsNumeric(anio) Then
            MsgBox("no existe la ruta indicada. Proceso cancelado")
            Return ""
        End If
        ' Only a whole "yyyy" folder segment is replaced: with the setting "D:\docs\yyyy\in\",
        ' typing the year Y gives "D:\docs\Y\in\".
        Dim year_doc As String = rut.Replace("\yyyy\", "\" & anio & "\").Replace("/yyyy/", "/" & anio & "/")
        ' Two layouts are tried: first a _IMPORTADOS_PREVIAMENTE_ subfolder holding the file
        ' ("...\in\_IMPORTADOS_PREVIAMENTE_\a.pdf"), then the same text used as a file-name prefix
        ' ("...\in\_IMPORTADOS_PREVIAMENTE_a.pdf").
        rutaFile = IO.Path.Combine(year_doc.TrimEnd("\"c).TrimEnd("/"c), "_IMPORTADOS_PREVIAMENTE_", nombre)
        If Not IO.File.Exists(rutaFile) Then
            rutaFile = year_doc & "_IMPORTADOS_PREVIAMENTE_" & nombre
        End If

        ' plan B: <id_doc>.bin dentro de ruta_ficheros_historicos\<id_doc>\Images\Original.
        If Not IO.File.Exists(rutaFile) AndAlso Not String.IsNullOrWhiteSpace(id_doc) Then
            ' With a blank ruta_ficheros_historicos the .bin path becomes relative, starting at
            ' the id_doc folder.
            Dim baseHistoricos As String = If(String.IsNullOrWhiteSpace(ruta_ficheros_historicos), "", ruta_ficheros_historicos.TrimEnd("\"c))
            rutaFile = IO.Path.Combine(baseHistoricos, id_doc, "Images", "Original", id_doc & ".bin")
        End If

        Return rutaFile
    End Function
    ''' <summary>
    ''' Header clicks are ignored. File name and ID_DOC are read from the row, with DBNull giving
    ''' "", and the result of obtener_ruta is opened in the form's Gb_visor group box. Unlike the
    ''' other handlers, failures here are reported to the user through MsgBox.
    ''' </summary>
    Sub dgv_ver_documento(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then
            Return
        End If
        If e.ColumnIndex < 0 Then
            Return
        End If
        Dim dgv As DataGridView = TryCast(sender, DataGridView)
        If dgv Is Nothing Then
            Return
        End If
        ' A column bound to nombre_file under another name is still found; with no such column
        ' nothing is read and no prompt is shown.
        Dim colFile As String = NombreColumnaFichero(dgv)
        If colFile Is Nothing Then
            MsgBox("No se encontró la columna del nombre de fichero (nombre_file).")
            Return
        End If
        Dim funciones As New Funciones(_permisos, _auth_id)
        Dim doc As New Clase_VisorPDF(_permisos, _auth_id, id_cuenta_mail_solvirel)
        Dim nombreFile As String = ""
        Dim idDoc As String = ""
        Dim ruta_fichero As String
        Dim frm As Form
        Dim visor_pdf As GroupBox
        Try
            ' ID_DOC is optional: without that column idDoc stays "", and obtener_ruta skips the
            ' .bin fallback.
            If Not IsDBNull(dgv.Rows(e.RowIndex).Cells(colFile).Value) Then
                nombreFile = dgv.Rows(e.RowIndex).Cells(colFile).Value.ToString()
            End If
            If dgv.Columns.Contains("ID_DOC") Then
                If Not IsDBNull(dgv.Rows(e.RowIndex).Cells("ID_DOC").Value) Then
                    idDoc = dgv.Rows(e.RowIndex).Cells("ID_DOC").Value.ToString()
                End If
            End If
        Catch ex As Exception
            MsgBox("No se pudo leer la fila del fichero: " & ex.Message)
            Return
        End Try
        ' si no se encuentra, obtener_ruta pregunta año y plan B; si sigue sin existir, avisar
        ruta_fichero = obtener_ruta(nombreFile, idDoc)
        frm = dgv.FindForm()
        visor_pdf = Nothing
        ' When no Gb_visor group box is found, visor_pdf stays Nothing and is still passed to
        ' abrir_doc.
        If Not frm Is Nothing Then
            For Each ctr As Control In funciones.ObtenerControles(Of GroupBox)(frm)
                If String.Equals(ctr.Name, "Gb_visor", StringComparison.OrdinalIgnoreCase) Then
                    visor_pdf = TryCast(ctr, GroupBox)
                    Exit For
                End If
            Next
        End If
        Try
            ' A blank path comes from an empty file name or a rejected year entry in obtener_ruta.
            If String.IsNullOrWhiteSpace(ruta_fichero) Then
                MsgBox("No hay nombre de fichero o ruta para abrir.")
                Return
            End If
            If IO.File.Exists(ruta_fichero) Then
                doc.abrir_doc(ruta_fichero, visor_pdf)
            Else
                MsgBox("El documento no se encuentra en la ruta indicada:" & vbCrLf & ruta_fichero)
            End If
        Catch ex As Exception
            MsgBox("Error al abrir el documento: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' A click on the "importar" column, found by HeaderText, copies a tick state to every
    ''' dtg_ficheros row with the clicked row's cod_list_uid. Clicks in other columns, and
    ''' ColumnIndex -1, do nothing.
    ''' </summary>
    Sub crear_dtg_checkcolum(sender As DataGridView, e As DataGridViewCellEventArgs)
        Dim funciones As New Funciones(_permisos, _auth_id)
        Dim dgv As New DataGridView
        dgv = sender

        ' CommitEdit pushes any pending edit in the grid before its cells are read.
        dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)
        Dim existe_check As Boolean = False
        Dim col_index As Integer = e.ColumnIndex
        For Each col As DataGridViewColumn In dgv.Columns
            If col.HeaderText = "importar" Then
                existe_check = True
            End If
        Next
        If existe_check = True AndAlso col_index >= 0 AndAlso dgv.Columns(col_index).HeaderText = "importar" Then
            Dim frm As New Form
            frm = dgv.FindForm()
            Dim dgv_ficheros As New DataGridView
            For Each ctr As Control In funciones.ObtenerControles(Of DataGridView)(frm)
                If ctr.Name = "dtg_ficheros" Then
                    dgv_ficheros = CType(ctr, DataGridView)
                    Exit For
                End If
            Next
            Dim value As Boolean
            Try
                Dim cell As DataGridViewCheckBoxCell = CType(dgv.Rows.Item(e.RowIndex).Cells("importar"), DataGridViewCheckBoxCell)
                If Not cell Is Nothing Then
                    ' The files get the negation of the value read here. This matches the clicked
                    ' row only if the cell still holds its pre-click value when this runs, as
                    ' contar_seleccioados also assumes.
                    If cell.Value = True Then
                        value = False
                    Else
                        value = True
                    End If

                End If
                ' If dtg_ficheros is missing, the placeholder empty grid means no file row
                ' changes.
                Dim id_unico As String = dgv.Rows(e.RowIndex).Cells("cod_list_uid").Value
                For Each dgvr As DataGridViewRow In dgv_ficheros.Rows
                    If dgvr.Cells("cod_list_uid").Value = id_unico Then
                        CType(dgvr.Cells("importar"), DataGridViewCheckBoxCell).Value = value
                    End If
                Next
            Catch ex As Exception

            End Try

        End If

    End Sub
    Sub contar_seleccioados(sender As DataGridView, e As DataGridViewCellEventArgs)
        Dim funciones As New Funciones(_permisos, _auth_id)
        Dim dgv As New DataGridView
        dgv = sender
        dgv.CommitEdit(DataGridViewDataErrorContexts.Commit)

        Dim existe_check As Boolean = False
        For Each col As DataGridViewColumn In dgv.Columns
            If col.HeaderText = "importar" Then
                existe_check = True
            End If
        Next
        ' Unlike crear_dtg_checkcolum, there is no ColumnIndex >= 0 check, and this line is
        ' outside the Try.
        If existe_check = True AndAlso dgv.Columns(e.ColumnIndex).HeaderText = "importar" Then
            Dim frm As New Form
            frm = dgv.FindForm()
            Dim dgv_ficheros As New DataGridView
            For Each ctr As Control In funciones.ObtenerControles(Of DataGridView)(frm)
                If ctr.Name = "dtg_ficheros" Then
                    dgv_ficheros = CType(ctr, DataGridView)
                    Exit For
                End If
            Next
            Try
                ' Placeholder text boxes absorb the totals when tb_email_seleccionados or
                ' tb_ficheros_seleccionados is absent from the form.
                Dim txt_Emails, txt_ficheros As New TextBox

                For Each ctr As Control In funciones.ObtenerControles(Of TextBox)(frm)
                    If ctr.Name = "tb_email_seleccionados" Then
                        txt_Emails = CType(ctr, TextBox)
                    End If
                    If ctr.Name = "tb_ficheros_seleccionados" Then
                        txt_ficheros = CType(ctr, TextBox)
                    End If
                Next
                ' The clicked row still holds its old value at this point, so it is counted
                ' ahead: with two rows already ticked, ticking a third gives 1 + 2 = 3, and
                ' unticking one of three gives -1 + 3 = 2.
                Dim fila_importar As Integer = 0
                'si el check sobre el que clicamos aún no está marcado, se cuenta
                If dgv.Rows(e.RowIndex).Cells("Importar").Value = False Then
                    fila_importar = 1
                Else
                    fila_importar = -1
                End If
                ' The loop includes the clicked row with its old value, which the ±1 set above
                ' offsets.
                For Each dgvr As DataGridViewRow In dgv.Rows
                    If dgvr.Cells("importar").Value = True Then
                        fila_importar += 1
                    End If
                Next
                txt_Emails.Text = fila_importar
                Dim files As Integer = 0
                ' The files total counts dtg_ficheros ticks as they stand, with no adjustment for
                ' the current click.
                For Each dgvr As DataGridViewRow In dgv_ficheros.Rows
                    If dgvr.Cells("importar").Value = True Then
                        files += 1
                    End If
                Next
                txt_ficheros.Text = files

            Catch ex As Exception

            End Try

        End If

    End Sub
    ''' <summary>
    ''' Fills three totals: all rows, rows whose from_limpio contains "@", and the rest. The last
    ''' two always add up to the first. A null from_limpio counts with the rest; the new-row
    ''' placeholder is not counted.
    ''' </summary>
    Sub dgv_DataBindingComplete_cuenta_pagares(sender As DataGridView, e As DataGridViewBindingCompleteEventArgs)
        Dim funciones As New Funciones(_permisos, _auth_id)
        Dim dgv As New DataGridView
        dgv = sender
        Dim count_emails As Integer = 0
        Dim count_from_email As Integer = 0
        Dim count_from_texto As Integer = 0
        Dim frm As New Form
        frm = dgv.FindForm()
        Dim txt_pagares, txt_casados, txt_pendientes As New TextBox
        ' Each total goes to the text box of that exact name; a missing box leaves its placeholder
        ' to receive the value unseen.
        For Each ctr As Control In funciones.ObtenerControles(Of TextBox)(frm)
            If ctr.Name = "tb_total_pagares" Then
                txt_pagares = CType(ctr, TextBox)
            ElseIf ctr.Name = "tb_casados" Then
                txt_casados = CType(ctr, TextBox)
            ElseIf ctr.Name = "tb_pendientes" Then
                txt_pendientes = CType(ctr, TextBox)
            End If
        Next
        Try
            For Each dgvr As DataGridViewRow In dgv.Rows
                If dgvr.IsNewRow Then Continue For
                ' Convert.ToString turns Nothing and DBNull into "", which has no "@" and so
                ' counts with the rest; a missing from_limpio column sends the first row to the
                ' Catch, and no total is written.
                Dim texto_from As String = Convert.ToString(dgvr.Cells("from_limpio").Value)
                count_emails += 1
                If texto_from.Contains("@") Then
                    count_from_email += 1
                Else
                    count_from_texto += 1
                End If
            Next
            txt_pagares.Text = count_emails
            txt_casados.Text = count_from_email
            txt_pendientes.Text = count_from_texto
        Catch ex As Exception

        End Try
    End Sub
End Class
