' Builds a workflow screen with two grids of workflows (individual and automatic approval), a
' control panel with a matching button, and an invoice group box that fills when a workflow row is
' clicked. Load creates these controls through the Funciones helpers, binds query results through
' a BindingSource, places them in tlp_workflow, then starts a background sync and a repeating
' timer; each successful sync rebinds both workflow grids. Clicking a workflow row rebuilds the
' invoice grid for its guid_wf. Selecting an invoice row shows a totals box in tlp_funcional when
' several rows share its REF. The matching button fills the enabled SQL templates with each
' selected invoice, runs them and logs every result.
Imports System.Globalization

Public Class WorkFlow

    ''' <summary>
    ''' Passed, together with _permisos, to every Consultas, Funciones and Formatos_dtg instance
    ''' this form creates, so it must be set before Load runs.
    ''' </summary>
    Public _auth_id As String
    Public _id_acceso As Integer
    Public _permisos As ArrayList
    ''' <summary>
    ''' Kept so RefrescarGridsWorkflowDesdeMaria can rebind the workflow grids without searching the
    ''' control tree.
    ''' </summary>
    Private _dtg_workflow As DataGridView
    Private _dtg_workflow_automatica As DataGridView
    ''' <summary>
    ''' Created once by IniciarTimerSincronizacionFacturas and released in WorkFlow_FormClosed.
    ''' </summary>
    Private _timerFacturasSync As Timer
    ''' <summary>
    ''' Cell of tlp_funcional that holds the REF summary box: column 8 with a span of 2 covers
    ''' columns 8–9, and row 0 with a span of 3 covers rows 0–2. These must stay inside the grid
    ''' that crear_tlp builds.
    ''' </summary>
    Private Const RefDuplicadasEnTlpFuncColumn As Integer = 8
    Private Const RefDuplicadasEnTlpFuncRow As Integer = 0
    Private Const RefDuplicadasEnTlpFuncColumnSpan As Integer = 2
    Private Const RefDuplicadasEnTlpFuncRowSpan As Integer = 3
    Public cuenta_mail As String
    Public pass As String
    ''' <summary>
    ''' Passed to Formatos_dtg in formato_dtg. It holds 0 unless it is set from outside before the
    ''' grids are formatted.
    ''' </summary>
    Public id_cuenta_mail_solvirel As Integer
    ''' <summary>
    ''' Used both to name the summary group box and to find it again, with a case-insensitive match,
    ''' so at most one copy stays in tlp_funcional.
    ''' </summary>
    Private Shared ReadOnly NombreGbResumenRefDuplicada As String = "gb_resumen_ref_duplicada"
    ''' <summary>
    ''' Builds all group boxes at run time and only then starts syncing, so the refresh callbacks
    ''' always find the grids already stored in the fields.
    ''' </summary>
    Private Sub WorkFlow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim obj_consultas As New Consultas(_permisos, _auth_id)
        Dim obj_funciones As New Funciones(_permisos, _auth_id)

        Dim gb_workflow As New GroupBox
        gb_workflow = obj_funciones.crear_gb("gb_workflow", "Workflow individuales", "1")
        Dim dtg_workflow As New DataGridView
        dtg_workflow = obj_funciones.crear_dtg("dtg_workflow")
        Dim dt_workflow As New DataTable
        dt_workflow = obj_consultas.consulta_datatable(1, obj_consultas.consulta_workflow_individuales(1))
        dtg_workflow.DataSource = Nothing
        ' Formatting comes before binding so the type 1 DataBindingComplete and CellClick handlers
        ' are in place when the BindingSource is assigned.
        formato_dtg(1, dtg_workflow)
        Dim bind As New BindingSource
        bind.DataSource = dt_workflow
        dtg_workflow.DataSource = bind
        ' Stored so later refreshes can swap the table behind the same BindingSource.
        _dtg_workflow = dtg_workflow
        gb_workflow.Controls.Add(dtg_workflow)

        ' Only direct children of the group box get the font; controls nested deeper keep their
        ' own.
        For Each ctrl As Control In gb_workflow.Controls
            ctrl.Font = New System.Drawing.Font("arial", 9, FontStyle.Regular)
        Next

        Dim gb_workflow_automatica As New GroupBox
        gb_workflow_automatica = obj_funciones.crear_gb("gb_workflow_automatica", "Workflow Aprobacióm Automatica", "2")
        Dim dtg_workflow_automatica As New DataGridView
        dtg_workflow_automatica = obj_funciones.crear_dtg("dtg_workflow_automatica")
        Dim dt_workflow_automatica As New DataTable
        dt_workflow_automatica = obj_consultas.consulta_datatable(1, obj_consultas.consulta_workflow_individuales(2))
        dtg_workflow_automatica.DataSource = Nothing
        Dim bind_automatica As New BindingSource
        bind_automatica.DataSource = dt_workflow_automatica
        dtg_workflow_automatica.DataSource = bind_automatica
        _dtg_workflow_automatica = dtg_workflow_automatica
        ' Attaches the same type 1 handlers as the first grid, including CellClick into
        ' Workflow_seleccionado, so a click in either workflow grid loads its invoices.
        formato_dtg(1, dtg_workflow_automatica)

        gb_workflow_automatica.Controls.Add(dtg_workflow_automatica)
        For Each ctrl As Control In gb_workflow_automatica.Controls
            ctrl.Font = New System.Drawing.Font("arial", 9, FontStyle.Regular)
        Next

        Dim gb_funcional As New GroupBox
        gb_funcional = obj_funciones.crear_gb("gb_funcional", "Cuadro de mandos", "2")
        Dim tlp_funcional As New TableLayoutPanel
        tlp_funcional = obj_funciones.crear_tlp("tlp_funcional", 10, 3, "")

        ' TryCast leaves Nothing if the helper returns something other than a Button; the panel is
        ' then added without a matching button.
        Dim bt_match As Button = TryCast(obj_funciones.crear_cuadro_herramienta(5, "bt_matching", "", "", 1), Button)

        If bt_match IsNot Nothing Then
            bt_match.BackgroundImage = My.Resources.ResourceManager.GetObject("enviar")
            bt_match.BackgroundImageLayout = ImageLayout.Zoom

            AddHandler bt_match.Click, AddressOf bt_matching_Click

            tlp_funcional.Controls.Add(bt_match, 0, 0)
            tlp_funcional.SetColumnSpan(bt_match, 1)
            tlp_funcional.SetRowSpan(bt_match, 3)
        End If

        gb_funcional.Controls.Add(tlp_funcional)

        For Each ctrl As Control In gb_funcional.Controls
            ctrl.Font = New System.Drawing.Font("arial", 9, FontStyle.Regular)
        Next

        Dim gb_Facturas_lanrato As New GroupBox
        ' Starts empty. Workflow_seleccionado finds it by this exact name and puts the invoice
        ' grid inside it.
        gb_Facturas_lanrato = obj_funciones.crear_gb("gb_Facturas_lanrato", "Facturas Lanrato", "3")
        For Each ctrl As Control In gb_Facturas_lanrato.Controls
            ctrl.Font = New System.Drawing.Font("arial", 9, FontStyle.Regular)
        Next

        ' Positions in tlp_workflow: the individual grid takes columns 0–2 and rows 1–6, and the
        ' automatic grid takes columns 0–2 and rows 7–9. The control panel sits in row 0 from
        ' column 2 with a span of 10. The invoice box takes columns 3–11 and rows 1–6, beside the
        ' individual grid.
        tlp_workflow.Controls.Add(gb_workflow, 0, 1)
        Me.tlp_workflow.SetColumnSpan(gb_workflow, 3)
        Me.tlp_workflow.SetRowSpan(gb_workflow, 6)

        tlp_workflow.Controls.Add(gb_workflow_automatica, 0, 7)
        Me.tlp_workflow.SetColumnSpan(gb_workflow_automatica, 3)
        Me.tlp_workflow.SetRowSpan(gb_workflow_automatica, 3)

        tlp_workflow.Controls.Add(gb_funcional, 2, 0)
        Me.tlp_workflow.SetColumnSpan(gb_funcional, 10)
        Me.tlp_workflow.SetRowSpan(gb_funcional, 1)

        tlp_workflow.Controls.Add(gb_Facturas_lanrato, 3, 1)
        Me.tlp_workflow.SetColumnSpan(gb_Facturas_lanrato, 9)
        Me.tlp_workflow.SetRowSpan(gb_Facturas_lanrato, 6)

        ' The first sync runs off the UI thread so the form can open with the data it already has.
        ' Later syncs come from the timer.
        IniciarSincronizacionFacturasPendientesInicialBackground()
        IniciarTimerSincronizacionFacturas()

    End Sub

    ''' <summary>
    ''' Runs one sync on a worker thread and passes its result back to the UI thread, either as a
    ''' warning or as a grid refresh.
    ''' </summary>
    Private Sub IniciarSincronizacionFacturasPendientesInicialBackground()

        ' The fields are copied into locals so the lambda works with the values present at start
        ' instead of reading form fields from the worker thread.
        Dim auth_id_sync As String = _auth_id
        Dim permisos_sync As ArrayList = _permisos

        Task.Run(Sub()

            ' Ejecutar returns Nothing on success and an error text otherwise, which decides the
            ' branch below.
            Dim errorSincronizacion As String = SincronizacionFacturasPendientesWorkflow.Ejecutar(auth_id_sync, permisos_sync)

            ' BeginInvoke posts the callback to the UI thread. Any exception from posting, such as
            ' a window handle that is already gone, is swallowed and the result is dropped.
            If Not Me.IsDisposed Then

                Try
                    Me.BeginInvoke(CType(Sub()

                        ' Checked again because the form can close between posting the callback
                        ' and running it.
                        If Me.IsDisposed Then Return

                        If errorSincronizacion IsNot Nothing Then
                            ' On failure the grids are not touched, so they keep showing the rows
                            ' loaded at Load.
                            MsgBox("No se pudo sincronizar facturas pendientes desde SQL Server a MariaDB. Se mostrarán los datos ya existentes en intranet." & vbCrLf & vbCrLf & errorSincronizacion, MsgBoxStyle.Exclamation, "Sincronización workflow")

                        Else
                            Me.RefrescarGridsWorkflowDesdeMaria()

                        End If

                    End Sub, Action))
                Catch
                End Try

            End If

        End Sub)

    End Sub

    ''' <summary>
    ''' The guard keeps a single timer even if this is called again. Because the handler is attached
    ''' to Tick, each sync runs on the UI thread.
    ''' </summary>
    Private Sub IniciarTimerSincronizacionFacturas()

        If _timerFacturasSync Is Nothing Then

            _timerFacturasSync = New Timer With {
                .Interval = SincronizacionFacturasPendientesWorkflow.IntervaloTimerMs
            }

            AddHandler _timerFacturasSync.Tick, AddressOf TimerFacturasSync_Tick
            _timerFacturasSync.Start()

        End If

    End Sub

    ''' <summary>
    ''' Unlike the first sync, this calls Ejecutar directly in the Tick handler and reports no
    ''' error. After a failure the grids keep their data until a later tick succeeds.
    ''' </summary>
    Private Sub TimerFacturasSync_Tick(sender As Object, e As EventArgs)

        Dim errorSincronizacion As String = SincronizacionFacturasPendientesWorkflow.Ejecutar(_auth_id, _permisos)

        If errorSincronizacion Is Nothing Then Me.RefrescarGridsWorkflowDesdeMaria()

    End Sub

    ''' <summary>
    ''' Reruns both workflow queries and rebinds each grid that still exists. A grid that is Nothing
    ''' or disposed is skipped, so this can run during teardown.
    ''' </summary>
    Private Sub RefrescarGridsWorkflowDesdeMaria()

        Dim obj_consultas As New Consultas(_permisos, _auth_id)
        Dim dt_workflow As DataTable
        Dim dt_workflow_automatica As DataTable
        Dim bind_workflow As BindingSource
        Dim bind_workflow_automatica As BindingSource

        If _dtg_workflow IsNot Nothing AndAlso Not _dtg_workflow.IsDisposed Then

            dt_workflow = obj_consultas.consulta_datatable(1, obj_consultas.consulta_workflow_individuales(1))
            ' The BindingSource from Load is normally found here. Replacing only its DataSource
            ' keeps the grid bound to the same object and leaves the handlers from formato_dtg in
            ' place.
            bind_workflow = TryCast(_dtg_workflow.DataSource, BindingSource)

            If bind_workflow IsNot Nothing Then
                bind_workflow.DataSource = dt_workflow

            Else
                ' Fallback for a grid whose DataSource is no longer a BindingSource: the table is
                ' bound directly.
                _dtg_workflow.DataSource = dt_workflow

            End If

        End If

        If _dtg_workflow_automatica IsNot Nothing AndAlso Not _dtg_workflow_automatica.IsDisposed Then

            dt_workflow_automatica = obj_consultas.consulta_datatable(1, obj_consultas.consulta_workflow_individuales(2))
            bind_workflow_automatica = TryCast(_dtg_workflow_automatica.DataSource, BindingSource)

            If bind_workflow_automatica IsNot Nothing Then
                bind_workflow_automatica.DataSource = dt_workflow_automatica

            Else
                _dtg_workflow_automatica.DataSource = dt_workflow_automatica

            End If

        End If

    End Sub

    ''' <summary>
    ''' Stopping, unhooking and disposing the timer here ensures no Tick reaches a closed form. The
    ''' background sync guards itself with its IsDisposed checks.
    ''' </summary>
    Private Sub WorkFlow_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        If _timerFacturasSync IsNot Nothing Then
            _timerFacturasSync.Stop()
            RemoveHandler _timerFacturasSync.Tick, AddressOf TimerFacturasSync_Tick
            _timerFacturasSync.Dispose()
            _timerFacturasSync = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Removes the first child named NombreGbResumenRefDuplicada and then disposes it. The search
    ''' stops at the match before anything is removed, so the collection is never changed while it
    ''' is being enumerated.
    ''' </summary>
    Private Shared Sub RemoverGbResumenRefSiExiste(tlpHost As TableLayoutPanel)

        If tlpHost Is Nothing OrElse tlpHost.IsDisposed Then Return

        Dim encontrado As Control = Nothing

        For Each ctrl As Control In tlpHost.Controls
            If String.Equals(ctrl.Name, NombreGbResumenRefDuplicada, StringComparison.OrdinalIgnoreCase) Then
                encontrado = ctrl
                Exit For
            End If
        Next

        If encontrado IsNot Nothing Then
            tlpHost.Controls.Remove(encontrado)
            encontrado.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' The parameter _auth_id shadows the field of the same name, which is why the assignments go
    ''' through Me.
    ''' </summary>
    Public Sub New(_auth_id As String, id_acceso As String, permisos As ArrayList)

        ' Llamada requerida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me._auth_id = _auth_id
        ' The id arrives as a String and is converted implicitly to the Integer field.
        Me._id_acceso = id_acceso
        Me._permisos = permisos

    End Sub

    ''' <summary>
    ''' This leaves _auth_id and _permisos as Nothing, and every helper this form creates then
    ''' receives those values.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the first TableLayoutPanel named tlp_funcional that ObtenerControles yields from
    ''' this form, or Nothing before Load has built it.
    ''' </summary>
    Private Function ObtenerTlpFuncionalWorkflow() As TableLayoutPanel

        Dim obj_funciones As New Funciones(_permisos, _auth_id)

        For Each ctrl As Control In obj_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
            If String.Equals(ctrl.Name, "tlp_funcional", StringComparison.OrdinalIgnoreCase) Then
                Return TryCast(ctrl, TableLayoutPanel)

            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Gives three kinds of result: Nothing when the row index is out of range or no column
    ''' matches, "" for a Nothing or DBNull cell, and otherwise the cell text. A column matches on
    ''' DataPropertyName, Name or HeaderText, and the first matching column in the collection wins.
    ''' </summary>
    Private Function ObtenerValorCeldaString(dgv As DataGridView, rowIndex As Integer, nombreCampo As String) As String

        If rowIndex < 0 OrElse rowIndex >= dgv.Rows.Count Then Return Nothing

        nombreCampo = If(nombreCampo, "").Trim()

        For Each col As DataGridViewColumn In dgv.Columns
            If String.Equals(col.DataPropertyName, nombreCampo, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(col.Name, nombreCampo, StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(col.HeaderText, nombreCampo, StringComparison.OrdinalIgnoreCase) Then

                Dim val As Object = dgv.Rows(rowIndex).Cells(col.Index).Value
                If val Is Nothing OrElse IsDBNull(val) Then Return ""
                Return Convert.ToString(val)

            End If

        Next

        Return Nothing

    End Function
    ''' <summary>
    ''' Formats with N2 in the current culture, so 1234.5 shows as 1,234.50 in en-US and as 1.234,50
    ''' in es-ES. The height is kept at no less than 24 pixels.
    ''' </summary>
    Private Shared Function CrearTbResumenMoneda(val As Decimal) As TextBox

        Dim tb As New TextBox With {
            .ReadOnly = True,
            .Text = val.ToString("N2", CultureInfo.CurrentCulture),
            .BorderStyle = BorderStyle.FixedSingle,
            .BackColor = SystemColors.Control,
            .Margin = New Padding(0)
        }
        tb.Height = Math.Max(tb.PreferredHeight, 24)
        tb.TextAlign = HorizontalAlignment.Right
        Return tb

    End Function

    ''' <summary>
    ''' Wraps a TextBox in a filling panel because a single-line TextBox does not stretch
    ''' vertically. On each layout the box takes the panel width and is centred vertically: a
    ''' 30-pixel panel with a 24-pixel box gives Top = 3.
    ''' </summary>
    Private Shared Function CrearHostTextBoxResumen(tb As TextBox) As Panel

        Dim host As New Panel With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 2, 0, 2),
            .Padding = New Padding(0),
            .BackColor = Color.Transparent
        }

        tb.Dock = DockStyle.None
        tb.Margin = New Padding(0)
        host.Controls.Add(tb)

        AddHandler host.Layout,
            Sub(sender, le)
                ' Skipped while the panel has no size yet. Math.Max keeps Top at 0 when the panel
                ' is shorter than the box.
                If host.ClientSize.Width <= 0 OrElse host.ClientSize.Height <= 0 Then Return
                tb.Width = host.ClientSize.Width
                tb.Left = 0
                tb.Top = Math.Max(0, (host.ClientSize.Height - tb.Height) \ 2)
            End Sub

        Return host

    End Function

    ''' <summary>
    ''' Returns the column name with the table's own casing, or Nothing when the table or the column
    ''' is missing. The summary uses this to check that all four columns exist.
    ''' </summary>
    Private Shared Function ColumnaNombreTabla(dt As DataTable, campo As String) As String

        If dt Is Nothing Then Return Nothing

        For Each c As DataColumn In dt.Columns
            If String.Equals(c.ColumnName, campo, StringComparison.OrdinalIgnoreCase) Then Return c.ColumnName

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Any problem gives 0: missing row, missing column, DBNull, or a value that cannot be
    ''' converted, such as "abc". One bad cell therefore adds nothing to a sum instead of stopping
    ''' it. Text is read in the current culture, so "12,5" is 12.5 under es-ES.
    ''' </summary>
    Private Shared Function ObtenerDecimalFila(dr As DataRow, col As String) As Decimal

        If dr Is Nothing OrElse col Is Nothing OrElse Not dr.Table.Columns.Contains(col) Then Return 0D
        If IsDBNull(dr(col)) Then Return 0D

        Try

            Return Convert.ToDecimal(dr(col), CultureInfo.CurrentCulture)

        Catch
            Return 0D

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the REF summary for the selected invoice row. The old box is removed first, so any
    ''' early return leaves no summary shown.
    ''' </summary>
    Private Sub DtFacturasUbiquActualizarGbResumenRefDuplicadas(dgv As DataGridView, rowIndexSeleccionado As Integer)

        ' REF de la fila: si hay varias filas con la misma REF, suma Base / Líquido y muestra la diferencia.

        If dgv Is Nothing OrElse dgv.IsDisposed Then Return

        Dim tlpFun As TableLayoutPanel = ObtenerTlpFuncionalWorkflow()

        If tlpFun Is Nothing OrElse tlpFun.IsDisposed Then Return

        RemoverGbResumenRefSiExiste(tlpFun)

        ' Works only when the grid is bound through a BindingSource over a DataTable, as
        ' Workflow_seleccionado binds it.
        Dim bs As BindingSource = TryCast(dgv.DataSource, BindingSource)
        Dim dt As DataTable = If(bs IsNot Nothing, TryCast(bs.DataSource, DataTable), Nothing)

        If dt Is Nothing OrElse rowIndexSeleccionado < 0 Then Return

        Dim colRef As String = ColumnaNombreTabla(dt, "REF")
        Dim colBase As String = ColumnaNombreTabla(dt, "BaseImponible")
        Dim colLiq As String = ColumnaNombreTabla(dt, "ImporteLiquido")
        Dim colNeto As String = ColumnaNombreTabla(dt, "NETO_UB")

        ' All four columns are needed. If any one is missing, no summary appears.
        If String.IsNullOrEmpty(colRef) OrElse String.IsNullOrEmpty(colBase) OrElse String.IsNullOrEmpty(colLiq) OrElse String.IsNullOrEmpty(colNeto) Then Return
        If rowIndexSeleccionado >= dgv.Rows.Count Then Return

        Dim valRef As Object = Nothing

        ' REF is read from the displayed row and then matched by value in the DataTable, so the
        ' grouping does not depend on whether the grid order matches the table order. If no cell
        ' matches, refStr is "" and the group is the set of rows with a blank REF.
        With dgv.Rows(rowIndexSeleccionado)

            For Each cel As DataGridViewCell In .Cells

                If String.Equals(cel.OwningColumn.DataPropertyName, colRef, StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(cel.OwningColumn.Name, colRef, StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(cel.OwningColumn.HeaderText, colRef, StringComparison.OrdinalIgnoreCase) Then

                    valRef = cel.Value
                    Exit For

                End If

            Next

        End With

        Dim refStr As String = If(valRef Is Nothing OrElse IsDBNull(valRef), "", Convert.ToString(valRef).Trim())

        ' Trimming and the case-insensitive compare put "ab1 " and "AB1" in the same group. The
        ' group includes the selected row itself.
        Dim filasGrupo As List(Of DataRow) = dt.Rows.Cast(Of DataRow)() _
            .Where(Function(r)
                Dim refCompare As String = ""
                If Not IsDBNull(r(colRef)) AndAlso Not r(colRef) Is Nothing Then refCompare = r(colRef).ToString().Trim()
                Return String.Equals(refCompare, refStr, StringComparison.OrdinalIgnoreCase)
            End Function).ToList()

        ' A REF that appears only once gets no summary box.
        If filasGrupo.Count <= 1 Then Return

        Dim totalBase As Decimal = filasGrupo.Sum(Function(r) ObtenerDecimalFila(r, colBase))
        Dim totalLiq As Decimal = filasGrupo.Sum(Function(r) ObtenerDecimalFila(r, colLiq))
        Dim totalNeto As Decimal = filasGrupo.Sum(Function(r) ObtenerDecimalFila(r, colNeto))
        Dim nFilas As Integer = filasGrupo.Count
        ' Difference is the mean NETO_UB minus the total base, rounded to 2 decimals. For example,
        ' two rows with NETO_UB 500 and 500 and bases 200 and 250 give 1000 / 2 − 450 = 50. Since
        ' at least two rows reach this line, the zero-count branch does not apply here.
        Dim difAlbaranParaFila As Decimal = Decimal.Round((If(nFilas > 0, totalNeto / nFilas, 0D)) - totalBase, 2)

        ' Etiqueta pequeña centrada arriba y cifra centrada debajo, TLP 3×2.

        Dim tlpResumen As New TableLayoutPanel With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 3,
            .RowCount = 2,
            .Padding = New Padding(2, 0, 2, 0),
            .Margin = New Padding(0)
        }

        ' Three equal columns and two equal rows: headings in row 0, amounts in row 1.
        tlpResumen.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        tlpResumen.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        tlpResumen.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 33.33333F))
        tlpResumen.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))
        tlpResumen.RowStyles.Add(New RowStyle(SizeType.Percent, 50.0F))

        Dim crearCabecera =
            Function(textoCabecera As String) As Label
                Return New Label With {
                    .Text = textoCabecera,
                    .Dock = DockStyle.Fill,
                    .AutoSize = False,
                    .Margin = New Padding(4, 0, 4, 0),
                    .Font = New Font("arial", 7, FontStyle.Bold),
                    .TextAlign = ContentAlignment.BottomCenter,
                    .Padding = New Padding(0)
                }
            End Function

        Dim lblCabB As Label = crearCabecera("Total B Imponible")
        Dim tbB As TextBox = CrearTbResumenMoneda(totalBase)
        tbB.Name = "tb_resumen_BaseImponible"

        Dim lblCabL As Label = crearCabecera("Total Imp Líquido")
        Dim tbL As TextBox = CrearTbResumenMoneda(totalLiq)
        tbL.Name = "tb_resumen_ImporteLiquido"

        Dim lblCabDif As Label = crearCabecera("Diferencia")
        Dim tbD1 As TextBox = CrearTbResumenMoneda(difAlbaranParaFila)
        tbD1.Name = "tb_resumen_DifNetoVsBase"

        ' Primera fila: siempre SOLO cabeceras ("Total B Imponible", …).
        tlpResumen.Controls.Add(lblCabB, 0, 0)
        tlpResumen.Controls.Add(lblCabL, 1, 0)
        tlpResumen.Controls.Add(lblCabDif, 2, 0)
        ' Segunda fila: cuadros de texto con los importes.
        tlpResumen.Controls.Add(CrearHostTextBoxResumen(tbB), 0, 1)
        tlpResumen.Controls.Add(CrearHostTextBoxResumen(tbL), 1, 1)
        tlpResumen.Controls.Add(CrearHostTextBoxResumen(tbD1), 2, 1)

        ' The constant name lets RemoverGbResumenRefSiExiste find this box later. The title shows
        ' how many rows share the REF.
        Dim gbRes As New GroupBox With {
            .Name = NombreGbResumenRefDuplicada,
            .Text = "REF Total Albaranes · " & nFilas.ToString(CultureInfo.CurrentCulture) & " en Factura",
            .Padding = New Padding(2, 0, 2, 0),
            .Margin = New Padding(2, 0, 2, 0),
            .AutoSize = False,
            .Dock = DockStyle.Fill,
            .Visible = True
        }

        gbRes.Controls.Add(tlpResumen)

        ' Layout is suspended while the box is added and spanned, so the panel lays out once.
        ' Finally resumes layout even if adding fails.
        tlpFun.SuspendLayout()

        Try

            tlpFun.Controls.Add(gbRes, RefDuplicadasEnTlpFuncColumn, RefDuplicadasEnTlpFuncRow)
            tlpFun.SetColumnSpan(gbRes, RefDuplicadasEnTlpFuncColumnSpan)
            tlpFun.SetRowSpan(gbRes, RefDuplicadasEnTlpFuncRowSpan)
            ' Puts the box at the top of the z-order within tlp_funcional.
            gbRes.BringToFront()

        Finally

            tlpFun.ResumeLayout(True)
            gbRes.Refresh()

        End Try

    End Sub

    ''' <summary>
    ''' A click on a column header (RowIndex −1) only clears the summary. A click on a data row
    ''' rebuilds it.
    ''' </summary>
    Private Sub dtg_Facturas_lanrato_ResumenRefDuplicada_CellClick(sender As Object, e As DataGridViewCellEventArgs)

        Dim dgv = TryCast(sender, DataGridView)
        If dgv Is Nothing Then Return

        Dim tlpFun As TableLayoutPanel = ObtenerTlpFuncionalWorkflow()

        If tlpFun IsNot Nothing Then RemoverGbResumenRefSiExiste(tlpFun)
        If e.RowIndex >= 0 Then DtFacturasUbiquActualizarGbResumenRefDuplicadas(dgv, e.RowIndex)

    End Sub

    ''' <summary>
    ''' CellClick and SelectionChanged can both fire for one click. Each pass removes the old box
    ''' first, so only one box is left.
    ''' </summary>
    Private Sub dtg_Facturas_lanrato_ResumenRefDuplicada_SelectionChanged(sender As Object, e As EventArgs)

        Dim dgv = TryCast(sender, DataGridView)
        If dgv Is Nothing Then Return

        Dim tlpFun As TableLayoutPanel = ObtenerTlpFuncionalWorkflow()

        If dgv.CurrentRow Is Nothing OrElse dgv.CurrentRow.Index < 0 Then
            If tlpFun IsNot Nothing Then RemoverGbResumenRefSiExiste(tlpFun)
            Return
        End If

        If tlpFun IsNot Nothing Then RemoverGbResumenRefSiExiste(tlpFun)
        DtFacturasUbiquActualizarGbResumenRefDuplicadas(dgv, dgv.CurrentRow.Index)
    End Sub

    ''' <summary>
    ''' Detaches, unfreezes and disposes each DataGridView in the group box. Other controls are left
    ''' for the caller. The children are copied into an array first because removing them from
    ''' gb.Controls during a For Each over that collection would change it mid-loop.
    ''' </summary>
    Private Shared Sub LiberarFacturasLanratoDentroDeGroupBox(gb As GroupBox)

        If gb Is Nothing OrElse gb.Controls.Count = 0 Then Return

        Dim ctrls(gb.Controls.Count - 1) As Control
        gb.Controls.CopyTo(ctrls, 0)

        For Each ctrl As Control In ctrls

            Dim grid = TryCast(ctrl, DataGridView)
            If grid Is Nothing OrElse grid.IsDisposed Then Continue For

            ' Each step has its own Try so that one failure does not stop the grid from being
            ' removed and disposed.
            Try
                grid.DataSource = Nothing
            Catch
            End Try

            Try
                grid.SuspendLayout()

                For Each col As DataGridViewColumn In grid.Columns
                    col.Frozen = False
                Next

            Catch
            Finally
                Try
                    grid.ResumeLayout(False)
                Catch
                End Try
            End Try

            If grid.Parent Is gb Then
                gb.Controls.Remove(grid)
            End If

            Try
                grid.Dispose()
            Catch
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Hooked to CellClick of both workflow grids. Clicks on headers or the row header give an
    ''' index of −1 and are ignored.
    ''' </summary>
    Private Sub Workflow_seleccionado(sender As Object, e As DataGridViewCellEventArgs)

        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return

        Dim dtg As DataGridView = TryCast(sender, DataGridView)
        If dtg Is Nothing Then Return

        Dim obj_consultas As New Consultas(_permisos, _auth_id)
        Dim obj_funciones As New Funciones(_permisos, _auth_id)

        Dim guid_wf As String = ObtenerValorCeldaString(dtg, e.RowIndex, "guid_wf")
        Dim nombre_workflow As String = ObtenerValorCeldaString(dtg, e.RowIndex, "nombre_workflow")

        ' Nothing (no guid_wf column) and a blank cell both stop here with a message.
        If String.IsNullOrWhiteSpace(guid_wf) Then
            MsgBox("No se pudo leer el identificador de workflow en la celda seleccionada.", MsgBoxStyle.Exclamation)
            Return
        End If

        Dim gb_Facturas_lanrato As GroupBox = Nothing

        For Each ctrl As Control In obj_funciones.ObtenerControles(Of GroupBox)(Me)
            If ctrl.Name = "gb_Facturas_lanrato" Then
                gb_Facturas_lanrato = TryCast(ctrl, GroupBox)
                Exit For

            End If

        Next

        If gb_Facturas_lanrato Is Nothing Then
            MsgBox("No se encontró el panel gb_Facturas_lanrato en el formulario.", MsgBoxStyle.Exclamation)
            Return

        End If

        gb_Facturas_lanrato.SuspendLayout()

        Try
            ' The old summary describes rows of the grid about to be freed, so it is removed
            ' first.
            Dim tlpFunOld As TableLayoutPanel = ObtenerTlpFuncionalWorkflow()

            If tlpFunOld IsNot Nothing Then RemoverGbResumenRefSiExiste(tlpFunOld)

            LiberarFacturasLanratoDentroDeGroupBox(gb_Facturas_lanrato)

            gb_Facturas_lanrato.Controls.Clear()
            ' A Nothing nombre_workflow joins as empty text, which gives "Facturas Lanrato - ".
            gb_Facturas_lanrato.Text = "Facturas Lanrato - " & nombre_workflow

            Dim dtg_Facturas_lanrato As DataGridView = obj_funciones.crear_dtg("dtg_Facturas_lanrato")
            Dim dt_workflow_facturas_lanrato As DataTable = obj_consultas.consulta_datatable(1, obj_consultas.consulta_facturas_lanrato_workflow(guid_wf))
            dtg_Facturas_lanrato.DataSource = Nothing

            ' Formatting comes before binding so the type 2 handlers, including the REF summary
            ' handlers, are attached when the table is bound.
            formato_dtg(2, dtg_Facturas_lanrato)

            gb_Facturas_lanrato.Controls.Add(dtg_Facturas_lanrato)

            Dim bind_Facturas_lanrato As New BindingSource() With {
                .DataSource = dt_workflow_facturas_lanrato
            }
            dtg_Facturas_lanrato.DataSource = bind_Facturas_lanrato
        Finally

            gb_Facturas_lanrato.ResumeLayout(True)

        End Try

    End Sub
    ''' <summary>
    ''' Type 1 is for the workflow grids and type 2 for the invoice grid. Any other id only sets
    ''' autosize and turns off the new-row line. Each call creates a new Formatos_dtg and adds
    ''' handlers, so calling it twice on one grid doubles every handler.
    ''' </summary>
    Public Sub formato_dtg(id_ As Integer, dtg As DataGridView)

        Dim obj_formatos As New Formatos_dtg(_permisos, _auth_id, id_cuenta_mail_solvirel)

        dtg.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        dtg.AllowUserToAddRows = False

        Select Case id_
            Case 1
                AddHandler dtg.DataBindingComplete, AddressOf obj_formatos.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf obj_formatos.dgv_DataBindingComplete_workflow_individuales
                AddHandler dtg.CellClick, AddressOf Workflow_seleccionado
            Case 2
                AddHandler dtg.DataBindingComplete, AddressOf obj_formatos.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf obj_formatos.dgv_DataBindingComplete_workflowfacturas_lanrato
                AddHandler dtg.DataBindingComplete,
                  Sub(s, ev) obj_formatos.dgv_DataBindingComplete_marcar_comentarios(DirectCast(s, DataGridView), ev)
                AddHandler dtg.CellClick, AddressOf dtg_Facturas_lanrato_ResumenRefDuplicada_CellClick
                AddHandler dtg.SelectionChanged, AddressOf dtg_Facturas_lanrato_ResumenRefDuplicada_SelectionChanged
            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Like ObtenerValorCeldaString, but it matches only Name or DataPropertyName, trims the text,
    ''' and returns "" for a missing column as well as for an empty cell.
    ''' </summary>
    Private Shared Function CeldaFacturaWorkflowTexto(row As DataGridViewRow, nombreColumna As String) As String

        If row Is Nothing OrElse row.DataGridView Is Nothing Then Return ""

        Dim dgv As DataGridView = row.DataGridView

        For Each col As DataGridViewColumn In dgv.Columns

            If String.Equals(col.Name, nombreColumna, StringComparison.OrdinalIgnoreCase) _
                OrElse String.Equals(col.DataPropertyName, nombreColumna, StringComparison.OrdinalIgnoreCase) Then

                Dim v As Object = row.Cells(col.Index).Value

                If v Is Nothing OrElse IsDBNull(v) Then Return ""

                Return Convert.ToString(v).Trim()

            End If
        Next

        Return ""

    End Function

    ''' <summary>
    ''' Expands the enabled SQL templates for each selected invoice, runs each statement, logs every
    ''' outcome and reports the failures.
    ''' </summary>
    Private Sub bt_matching_Click(sender As Object, e As EventArgs)

        Dim obj_consultas As New Consultas(_permisos, _auth_id)
        Dim obj_funciones As New Funciones(_permisos, _auth_id)

        Dim dtg_Facturas_lanrato As DataGridView = Nothing

        For Each ctrl As Control In obj_funciones.ObtenerControles(Of DataGridView)(Me)
            If String.Equals(ctrl.Name, "dtg_Facturas_lanrato", StringComparison.OrdinalIgnoreCase) Then
                dtg_Facturas_lanrato = TryCast(ctrl, DataGridView)
                Exit For
            End If
        Next

        If dtg_Facturas_lanrato Is Nothing Then
            MsgBox("No está cargado el listado de facturas (dtg_Facturas_lanrato). Seleccione antes un workflow.", MsgBoxStyle.Exclamation)
            Return
        End If

        ' SelectedRows holds only whole selected rows, so selecting single cells counts as no
        ' selection.
        If dtg_Facturas_lanrato.SelectedRows.Count = 0 Then
            MsgBox("No hay facturas seleccionadas.", MsgBoxStyle.Exclamation)
            Return
        End If

        ' Identificador → Tuple Item1: NUM_FACTURA (texto para consultas SQL) · Item2: REF
        Dim facturasPorIdAlbaran As New Dictionary(Of String, Tuple(Of String, String))(StringComparer.OrdinalIgnoreCase)

        For Each fila As DataGridViewRow In dtg_Facturas_lanrato.SelectedRows

            If fila Is Nothing OrElse fila.IsNewRow Then Continue For

            Dim id_albaran_upper As String = CeldaFacturaWorkflowTexto(fila, "IdAlbaranPro").ToUpperInvariant()
            Dim num_factura As String = CeldaFacturaWorkflowTexto(fila, "NUM_FACTURA")
            Dim ref_lanrato As String = CeldaFacturaWorkflowTexto(fila, "REF")

            ' One selected row without an id cancels the whole run before any statement is built.
            If String.IsNullOrWhiteSpace(id_albaran_upper) Then
                MsgBox("Una fila seleccionada no tiene IdAlbaranPro.", MsgBoxStyle.Exclamation)
                Return
            End If

            If Not facturasPorIdAlbaran.ContainsKey(id_albaran_upper) Then
                facturasPorIdAlbaran.Add(id_albaran_upper, Tuple.Create(num_factura, ref_lanrato))
            End If

        Next

        If facturasPorIdAlbaran.Count = 0 Then
            MsgBox("No se pudieron leer datos de las filas seleccionadas.", MsgBoxStyle.Exclamation)
            Return
        End If

        ' Placeholders del longtext (lanrato_matching_bills_configuracion): @documento = REF, @IdAlbaranPro, @num_factura
        Dim sentencias_update As New List(Of String)

        ' Only templates with filtro_ejecutar = 1 and a non-null text are loaded.
        Dim dt_config As DataTable = obj_consultas.consulta_datatable(1,
            "SELECT m.consulta_sql FROM lanrato_matching_bills_configuracion AS m " &
            "WHERE m.filtro_ejecutar = 1 AND m.consulta_sql IS NOT NULL")

        For Each fila_cfg As DataRow In dt_config.Rows

            Dim consulta_template As String = ""

            If Not IsDBNull(fila_cfg("consulta_sql")) AndAlso fila_cfg("consulta_sql") IsNot Nothing Then
                consulta_template = fila_cfg("consulta_sql").ToString()
            End If

            If String.IsNullOrWhiteSpace(consulta_template) Then Continue For

            For Each entry As KeyValuePair(Of String, Tuple(Of String, String)) In facturasPorIdAlbaran
                Dim id_albaran_upper As String = entry.Key
                Dim num_factura As String = entry.Value.Item1
                Dim ref_lanrato As String = entry.Value.Item2

                ' Placeholders are replaced as text, with each single quote doubled so that O'Neil
                ' becomes O''Neil inside a quoted literal. Two templates and three invoices give
                ' six statements, grouped by template.
                Dim sql_aplicado As String = consulta_template _
                    .Replace("@documento", ref_lanrato.Replace("'", "''")) _
                    .Replace("@IdAlbaranPro", id_albaran_upper.Replace("'", "''")) _
                    .Replace("@num_factura", num_factura.Replace("'", "''"))

                sentencias_update.Add(sql_aplicado)
            Next
        Next

        Dim mensaje_resumen As String = ""

        For Each sql_ejecutar As String In sentencias_update

            ' A return of 0 counts as an error, and any other value as correct.
            Dim retornsql As Integer = obj_consultas.ejecutar_update_sage(sql_ejecutar)

            ' One log row is written per statement, before the next one runs. Single quotes in the
            ' stored SQL become double quotes, and the row carries the user id and the current
            ' time.
            Dim dt_update_ejecutado As New DataTable
            dt_update_ejecutado.Columns.Add("resultado")
            dt_update_ejecutado.Columns.Add("sql_")
            dt_update_ejecutado.Columns.Add("e_crear")
            dt_update_ejecutado.Columns.Add("f_crear")

            dt_update_ejecutado.Rows.Add(
                If(retornsql = 0, "error", "correcto"),
                sql_ejecutar.Replace("'", """"),
                _auth_id,
                Now)
            obj_consultas.insert_tabla(dt_update_ejecutado, "lanrato_matching_bills_updates_ejecutados")

            If retornsql = 0 Then
                ' Failures are prepended, so the newest comes first, each as "error_" followed by
                ' its SQL.
                mensaje_resumen = If(retornsql = 0, "error", "correcto") & "_" & sql_ejecutar & " - " & mensaje_resumen
            End If

        Next

        ' When nothing failed the message is "Correcto". Either way it shows with the Information
        ' icon.
        If mensaje_resumen.Length = 0 Then
            mensaje_resumen = "Correcto"
        End If

        MsgBox(mensaje_resumen, MsgBoxStyle.Information)

    End Sub

End Class
