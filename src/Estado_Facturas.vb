''' <summary>
''' A form that lists suppliers, lets the user mark them, gathers marked ones into a send list,
''' shows one supplier's invoice state, and emails every supplier in the send list its invoice
''' state. Three group boxes each hold one grid: gb_proveedores the supplier list,
''' gb_proveedores_envio the send list, gb_estado_facturas the invoice state. Handlers reach a grid
''' by taking the first DataGridView that ObtenerControles returns. Any change replaces the grid
''' with a new one from crear_dtg, wired by formato_dtg and then bound through a BindingSource.
''' ver_todos decides whether the search box and the toggle button list all suppliers or only
''' habitual ones. Each send attempt is written to a log table.
''' </summary>
Public Class Estado_Facturas

#Region "Declaraciones"

    ''' <summary>
    ''' Passed to every Consultas, Funciones and Formatos_dtg built here, and written into the
    ''' e_crear column of each row saved.
    ''' </summary>
    Public _auth_id As String
    Public _id_acceso As Integer
    Public _permisos As ArrayList
    Public dt_factura_devuelta As New DataTable
    ''' <summary>
    ''' Nothing in this class assigns cuenta_mail, pass or id_cuenta_mail_solvirel. bt_enviar and
    ''' formato_dtg read them as they stand.
    ''' </summary>
    Public cuenta_mail As String
    Public pass As String
    Public id_cuenta_mail_solvirel As Integer


#End Region

#Region "Constructores"
    Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' id_acceso arrives as text and is converted when stored in the Integer field, so it must hold
    ''' a number.
    ''' </summary>
    Public Sub New(ByVal _auth_id As String, ByVal id_acceso As String, ByVal permisos As ArrayList)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Me._auth_id = _auth_id
        Me._id_acceso = id_acceso
        Me._permisos = permisos

    End Sub
#End Region

#Region "Eventos Formulario"

    ''' <summary>
    ''' Holds 1 while all suppliers are listed and 0 while only habitual ones are; it is compared
    ''' with the number 1 by implicit conversion.
    ''' </summary>
    Dim ver_todos As String

    Private Sub Estado_Facturas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' An empty filter makes the LIKE pattern '%%', so the first listing shows every supplier
        ' not marked as deleted.
        ver_todos = 1
        Call listar_proveedores("")
    End Sub
#End Region

#Region "Procedimientos"

#Region "Formatos_Datagrid"
    ''' <summary>
    ''' Builds a new Formatos_dtg on each call and adds its handlers to the given grid. 1 is the
    ''' supplier list (row colours, hidden id, click recount), 2 the send list (double-click shows
    ''' invoices), 3 the invoice grid (colours only). Any other id_ only sets sizing and disables
    ''' the new-row line. Grids are recreated rather than reused, so each grid gets its handlers
    ''' once.
    ''' </summary>
    Sub formato_dtg(ByVal id_ As Integer, ByVal dtg As DataGridView)
        'aqui se recogen las aplicaciones por programacion de los datagridview
        Dim Formatos As New Formatos_dtg(_permisos, _auth_id, id_cuenta_mail_solvirel)
        dtg.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        ' Without the new-row placeholder, the loops over Rows see only data rows, and no row has
        ' an empty "enviar" cell when .ToString is called on it.
        dtg.AllowUserToAddRows = False
        Select Case id_
            Case 1
                AddHandler dtg.DataBindingComplete, AddressOf Formatos.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf Formatos.dgv_DataBindingComplete_ocultar_id
                AddHandler dtg.CellClick, AddressOf dgv_contar_seleccionados
            Case 2
                AddHandler dtg.DataBindingComplete, AddressOf Formatos.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf Formatos.dgv_DataBindingComplete_ocultar_id
                AddHandler dtg.CellDoubleClick, AddressOf dgv_consulta_facturas
            Case 3
                AddHandler dtg.DataBindingComplete, AddressOf Formatos.dgv_DataBindingComplete_solo_alternar_color_filas


        End Select
    End Sub


#End Region

    ''' <summary>
    ''' Doubles backslashes and single quotes so a name can sit inside a quoted SQL literal, e.g.
    ''' Ana's\x becomes Ana''s\\x.
    ''' </summary>
    Private Function escapar_sql(ByVal txt As String) As String
        Return Replace(Replace(txt, "\", "\\"), "'", "''")
    End Function

    ''' <summary>
    ''' Replaces the supplier grid with one holding non-deleted suppliers whose name contains txt.
    ''' It adds the "enviar" checkbox column and fills the total and selected counters.
    ''' </summary>
    Sub listar_proveedores(ByVal txt As String)
        Dim Consultas As New Consultas(_permisos, _auth_id)
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_recorrer As New DataGridView
        ' Exit For removes only the first grid found; every rebuild leaves exactly one grid in the
        ' box, and the other handlers depend on that.
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            gb_proveedores.Controls.Remove(dtg_recorrer)
            dtg_recorrer.Dispose()
            Exit For
        Next
        Dim dtg1 As New DataGridView
        dtg1 = Funciones.crear_dtg("dtg_proveedores")
        gb_proveedores.Controls.Add(dtg1)
        Dim dt1 As New DataTable
        dt1 = Consultas.consulta_datatable(1, "SELECT id_proveedor, cif, nombre, e_mail FROM lanrato_proveedores WHERE f_eliminar IS NULL AND nombre LIKE '%" + escapar_sql(txt) + "%';")
        ' The handlers are attached before DataSource is set, so the DataBindingComplete handlers
        ' run on the binding two lines below.
        dtg1.DataSource = Nothing
        Call formato_dtg(1, dtg1)
        Dim bs_ As New BindingSource
        bs_.DataSource = dt1
        dtg1.DataSource = bs_
        ' The column is added after binding, so it comes after the four queried fields and is the
        ' fifth column (index 4), which other handlers read by position.
        Call Funciones.crear_dtg_checkcolum(dtg1, "enviar", 0)

        Dim total As Integer = dtg1.Rows.Count

        Dim selected As Integer = 0
        ' Counts rows whose "enviar" cell reads "True", so the counter matches the checkbox state
        ' crear_dtg_checkcolum just set.
        For Each _row As Object In dtg1.Rows
            If _row.cells("enviar").value.ToString = "True" Then
                selected += 1
            End If
        Next
        tb_total_proveedores.Text = total
        tb_seleccionados.Text = selected

    End Sub

    ''' <summary>
    ''' Same steps as listar_proveedores, with two differences: is_habitual = 1 is added to the
    ''' filter, and 1 instead of 0 is passed to crear_dtg_checkcolum. Changes to one usually belong
    ''' in both.
    ''' </summary>
    Sub listar_proveedores_habituales(ByVal txt As String)
        Dim Consultas As New Consultas(_permisos, _auth_id)
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            gb_proveedores.Controls.Remove(dtg_recorrer)
            dtg_recorrer.Dispose()
            Exit For
        Next
        Dim dtg1 As New DataGridView
        dtg1 = Funciones.crear_dtg("dtg_proveedores")
        gb_proveedores.Controls.Add(dtg1)
        Dim dt1 As New DataTable
        dt1 = Consultas.consulta_datatable(1, "SELECT id_proveedor, cif, nombre, e_mail FROM lanrato_proveedores WHERE f_eliminar IS NULL AND is_habitual = 1 AND nombre LIKE '%" + escapar_sql(txt) + "%';")
        dtg1.DataSource = Nothing
        Call formato_dtg(1, dtg1)
        Dim bs_ As New BindingSource
        bs_.DataSource = dt1
        dtg1.DataSource = bs_
        Call Funciones.crear_dtg_checkcolum(dtg1, "enviar", 1)


        Dim total As Integer = dtg1.Rows.Count

        Dim selected As Integer = 0
        For Each _row As Object In dtg1.Rows
            If _row.cells("enviar").value.ToString = "True" Then
                selected += 1
            End If
        Next
        tb_total_proveedores.Text = total
        tb_seleccionados.Text = selected

    End Sub

    Private Sub bt_solo_habituales_Click(sender As Object, e As EventArgs) Handles bt_solo_habituales.Click
        Dim bt_cambiartexto As New Button
        bt_cambiartexto = sender
        ' Each click flips between the two listings and relabels the button to offer the other
        ' one.
        If ver_todos = 1 Then
            Call listar_proveedores_habituales("")
            ver_todos = 0
            bt_cambiartexto.Text = "Ver Todos"
        Else
            Call listar_proveedores("")
            ver_todos = 1
            bt_cambiartexto.Text = "Ver Solo Habituales"
        End If

        ' Clearing a non-empty box raises TextChanged, which lists again using the ver_todos just
        ' set, so ver_todos has to change before this line.
        tb_buscar.ResetText()

    End Sub
    ''' <summary>
    ''' Runs a query and rebuilds the grid on every keystroke, keeping the listing mode chosen by
    ''' ver_todos. Marks set in the old grid are lost.
    ''' </summary>
    Private Sub tb_buscar_TextChanged(sender As Object, e As EventArgs) Handles tb_buscar.TextChanged
        Dim txt_buscar As New TextBox
        txt_buscar = sender
        Dim txt As String = txt_buscar.Text()

        If ver_todos = 1 Then
            Call listar_proveedores(txt)
        Else
            Call listar_proveedores_habituales(txt)

        End If
    End Sub

    ''' <summary>
    ''' Wired to CellClick of the supplier grid by formato_dtg case 1. The clicked cell's Value is
    ''' taken as its state before this click, so the count of checked rows is adjusted by one toward
    ''' the new state. With 3 checked, clicking a checked box shows 2 and clicking an unchecked one
    ''' shows 4.
    ''' </summary>
    Sub dgv_contar_seleccionados(ByVal sender As DataGridView, ByVal e As DataGridViewCellEventArgs)
        Dim dgv_data As New DataGridView
        dgv_data = sender
        Dim selected As Integer = 0
        Dim ch As New DataGridViewCheckBoxCell
        ' A header click has RowIndex -1 and is ignored. Clicks on non-checkbox cells leave the
        ' counter as it is.
        If e.RowIndex >= 0 AndAlso TypeOf (dgv_data.Rows(e.RowIndex).Cells(e.ColumnIndex)) Is DataGridViewCheckBoxCell Then
            ch = dgv_data.Rows(e.RowIndex).Cells(e.ColumnIndex)
            For Each _row As Object In dgv_data.Rows
                If _row.cells("enviar").value.ToString = "True" Then
                    selected += 1
                End If
            Next
            If ch.Value = True Then
                tb_seleccionados.Text = selected - 1
            Else
                tb_seleccionados.Text = selected + 1

            End If


        End If

    End Sub

    ''' <summary>
    ''' Sets is_habitual to 1 for each row whose fifth cell (the "enviar" checkbox) is checked,
    ''' updating the row keyed by id_proveedor. The grid is not relisted, and the message appears
    ''' however many rows were marked.
    ''' </summary>
    Private Sub bt_anadir_habitual_Click(sender As Object, e As EventArgs) Handles bt_anadir_habitual.Click
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            ' When the box has no grid, the loop variable keeps the empty grid built on the line
            ' above, so the row loop below does nothing.
            Exit For
        Next
        For x As Integer = 0 To dtg_recorrer.RowCount - 1
            If CType(dtg_recorrer.Rows(x).Cells(4), DataGridViewCheckBoxCell).Value = True Then
                Dim id_proveedor As String = dtg_recorrer.Rows(x).Cells(0).Value
                Dim dt As New DataTable
                dt.Columns.Add("is_habitual")
                dt.Columns.Add("e_crear")
                dt.Columns.Add("f_crear")

                ' e_crear and f_crear are overwritten with the current user and time on each
                ' update.
                dt.Rows.Add(1, _auth_id, Now)
                id_proveedor = Funciones.update_insert_select_tabla(dt, "lanrato_proveedores", "id_proveedor", id_proveedor)
            End If

        Next
        MsgBox("A los proveedores seleccionados se les ha puesto la condicion de habituales")

    End Sub

    ''' <summary>
    ''' Mirror of bt_anadir_habitual_Click, writing 0 instead of 1 to is_habitual.
    ''' </summary>
    Private Sub bt_quitar_habitual_Click(sender As Object, e As EventArgs) Handles bt_quitar_habitual.Click
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            Exit For
        Next
        For x As Integer = 0 To dtg_recorrer.RowCount - 1
            If CType(dtg_recorrer.Rows(x).Cells(4), DataGridViewCheckBoxCell).Value = True Then
                Dim id_proveedor As String = dtg_recorrer.Rows(x).Cells(0).Value
                Dim dt As New DataTable
                dt.Columns.Add("is_habitual")
                dt.Columns.Add("e_crear")
                dt.Columns.Add("f_crear")

                dt.Rows.Add(0, _auth_id, Now)
                id_proveedor = Funciones.update_insert_select_tabla(dt, "lanrato_proveedores", "id_proveedor", id_proveedor)
            End If

        Next
        MsgBox("A los proveedores seleccionados se les ha quitado la condicion de habituales")

    End Sub


    Private Sub bt_nuevo_proveedor_Click(sender As Object, e As EventArgs) Handles bt_nuevo_proveedor.Click
        Dim cif As String = ""
        Dim proveedor As String = ""
        Dim email As String = ""
        Dim habituales As String = "0"
        ' A cancelled InputBox returns an empty string, which is stored as it is; none of the
        ' three values is checked.
        cif = InputBox("Introduce el C.I.F. del proveedor")
        proveedor = InputBox("Introduce el nombre del proveedor")
        email = InputBox("Introduce el email del proveedor")
        ' Only Yes marks the supplier as habitual; No and Cancel both leave "0".
        If MsgBox("¿Quiere guardarlo como proveedor habitual?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
            habituales = "1"
        End If

        Dim dt As New DataTable
        dt.Columns.Add("cif")
        dt.Columns.Add("nombre")
        dt.Columns.Add("e_mail")
        dt.Columns.Add("is_habitual")
        dt.Columns.Add("e_crear")
        dt.Columns.Add("f_crear")

        dt.Rows.Add(cif, proveedor, email, habituales, _auth_id, Now)

        Dim Funciones As New Funciones(_permisos, _auth_id)
        ' Only Yes inserts. The supplier list is not reloaded, so the new supplier shows up at the
        ' next listing or search.
        If MsgBox("¿Quiere guardarlo el proveedor?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
            Funciones.insert_tabla(dt, "lanrato_proveedores")
            MsgBox("Se ha creado el proveedor")
        Else
            MsgBox("Se ha cancelado la creacion del proveedor")
        End If



    End Sub

    ''' <summary>
    ''' Rebuilds the send list as its current rows plus each checked supplier not already in it.
    ''' dt_enviados takes the supplier grid's columns except "enviar", so the send grid holds the
    ''' four queried fields followed by its own "eliminar" checkbox.
    ''' </summary>
    Private Sub bt_anadir_proveedor_Click(sender As Object, e As EventArgs) Handles bt_anadir_proveedor.Click
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            Exit For
        Next
        Dim dt_enviados As New DataTable
        For Each columna As DataGridViewColumn In dtg_recorrer.Columns

            Dim col As New DataColumn(columna.Name)
            If Not columna.Name = "enviar" Then
                dt_enviados.Columns.Add(col)
            End If

        Next
        Dim dtg_enviar As New DataGridView

        ' Copies the existing send rows by column position; both grids keep the four data columns
        ' first, so index col lines up with dt_enviados.
        For Each dtg_enviar In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores_envio)
            For Each row As DataGridViewRow In dtg_enviar.Rows
                Dim nueva_row As DataRow = dt_enviados.NewRow()
                For col As Integer = 0 To dt_enviados.Columns.Count - 1
                    nueva_row(col) = row.Cells(col).Value
                Next
                dt_enviados.Rows.Add(nueva_row)
            Next
            gb_proveedores_envio.Controls.Remove(dtg_enviar)
            Exit For
        Next

        ' A fresh grid replaces the removed one even when the box held none.
        dtg_enviar = New DataGridView
        dtg_enviar = Funciones.crear_dtg("dtg_proveedores_envio")
        gb_proveedores_envio.Controls.Add(dtg_enviar)
        For x = 0 To dtg_recorrer.RowCount - 1

            If CType(dtg_recorrer.Rows(x).Cells("enviar"), DataGridViewCheckBoxCell).Value = True Then
                Dim nueva_row As DataRow = dt_enviados.NewRow()
                For col As Integer = 0 To dt_enviados.Columns.Count - 1
                    nueva_row(col) = dtg_recorrer.Rows(x).Cells(col).Value
                Next
                ' existe becomes True when the id is already in the send list, including rows
                ' added earlier in this same loop, so a supplier is never listed twice.
                Dim existe As Boolean = False
                For Each row As DataRow In dt_enviados.Rows
                    ' nueva_row(0) is id_proveedor because it is the first column of the supplier
                    ' query. If supplier 7 is already listed, marking it again adds nothing.
                    If row.Item("id_proveedor") = nueva_row(0) Then

                        existe = True
                        Exit For
                    End If
                Next
                If Not existe = True Then

                    dt_enviados.Rows.Add(nueva_row)

                End If
            End If

        Next
        ' Wired before binding so that the DataBindingComplete handlers run and a double-click on
        ' a row shows that supplier's invoices.
        formato_dtg(2, dtg_enviar)
        Dim bs_ As New BindingSource
        bs_.DataSource = dt_enviados
        dtg_enviar.DataSource = bs_
        Call Funciones.crear_dtg_checkcolum(dtg_enviar, "eliminar", 0)

    End Sub

    ''' <summary>
    ''' Rebuilds the send list without the rows whose "eliminar" box (fifth cell) is checked. The
    ''' new grid gets the same wiring and checkbox column as in bt_anadir_proveedor_Click.
    ''' </summary>
    Private Sub bt_quitar_proveedor_Click(sender As Object, e As EventArgs) Handles bt_quitar_proveedor.Click
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores_envio)
            Exit For
        Next
        Dim dt_enviados As New DataTable
        For Each columna As DataGridViewColumn In dtg_recorrer.Columns

            Dim col As New DataColumn(columna.Name)

            If Not columna.Name = "eliminar" Then
                dt_enviados.Columns.Add(col)
            End If

        Next
        Dim nueva_row As DataRow
        For Each row As DataGridViewRow In dtg_recorrer.Rows
            ' Rows are kept, not deleted, so unchecked rows keep their order.
            If Not (CType(row.Cells(4), DataGridViewCheckBoxCell).Value = True) Then
                nueva_row = dt_enviados.NewRow()
                For col As Integer = 0 To dt_enviados.Columns.Count - 1
                    nueva_row(col) = row.Cells(col).Value
                Next
                dt_enviados.Rows.Add(nueva_row)
            End If
        Next

        gb_proveedores_envio.Controls.Remove(dtg_recorrer)

        dtg_recorrer = Funciones.crear_dtg("dtg_proveedores_envio")
        gb_proveedores_envio.Controls.Add(dtg_recorrer)
        formato_dtg(2, dtg_recorrer)
        Dim bs_ As New BindingSource
        bs_.DataSource = dt_enviados
        dtg_recorrer.DataSource = bs_

        Call Funciones.crear_dtg_checkcolum(dtg_recorrer, "eliminar", 0)


    End Sub

    ''' <summary>
    ''' For each row of the send list, in order, this queries the supplier's invoices since
    ''' dtp_desde, sends one mail with cuenta_mail and pass, and logs the attempt. A final message
    ''' reports success only if every send returned 1.
    ''' </summary>
    Private Sub bt_enviar_Click(sender As Object, e As EventArgs) Handles bt_enviar.Click
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim codigo As Integer = 0
        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores_envio)
            Exit For
        Next
        ' Fixed before the loop; the final check compares it with the number of sends that
        ' returned 1.
        Dim enviar_a As Integer = dtg_recorrer.RowCount

        Dim enviados As Integer = 0
        For x As Integer = 0 To dtg_recorrer.RowCount - 1
            'Envio de correo electronico
            Dim para As String = dtg_recorrer.Rows(x).Cells("e_mail").Value
            Dim asunto As String = "Estado Facturas Proveedores"
            Dim cc As New List(Of String)
            ' Each mail copies the same fixed accounting address.
            cc.Add("contabilidad.proveedores@empresa.example")
            Dim adjuntos As New List(Of String)

            Dim cif As String = dtg_recorrer.Rows(x).Cells("cif").Value
            ' yyyy-MM-dd matches the text comparison against the invoice date inside
            ' consulta_factura.
            Dim desde As String = dtp_desde.Value.ToString("yyyy-MM-dd")
            Dim dt As New DataTable
            Dim consulta As String = consulta_factura(cif, desde)
            dt = Funciones.consulta_datatable(consulta)

            Dim dtg_recorrer2 As New DataGridView
            For Each dtg_recorrer2 In Funciones.ObtenerControles(Of DataGridView)(gb_estado_facturas)
                Exit For
            Next
            ' While rows of the invoice grid are selected and the grid shows this supplier, it gets
            ' those rows instead of its own query result, and the subject and text are asked for.
            Dim filas_elegidas As Boolean = dtg_recorrer2.SelectedRows.Count > 0 AndAlso CStr(dtg_recorrer2.Tag) = cif
            If filas_elegidas Then
                ' dt keeps the query's columns after Clear and is handed with the grid to
                ' ExportarDataGridViewADataTable, which returns the table that is sent.
                dt.Clear()
                dt = Funciones.ExportarDataGridViewADataTable(dtg_recorrer2, dt)
            End If

            'a la hora de enviar los correos, se anade un mensaje especifico diciendo si no contiene facturas en base a si ha introducido el filtro o no.
            Dim sin_facturas_ As String = ""
            ' This note depends on this supplier's own invoices.
            If dt.Rows.Count = 0 Then
                sin_facturas_ = " No hay registros pendientes de comunicar. "
            End If

            Dim dt_respuesta As New DataTable
            dt_respuesta.Columns.Add("asunto")
            dt_respuesta.Columns.Add("texto")
            dt_respuesta.Columns.Add("para")
            dt_respuesta.Columns.Add("concopia")
            dt_respuesta.Columns.Add("adjuntos")
            dt_respuesta.Columns.Add("enviado")
            dt_respuesta.Columns.Add("e_crear")
            dt_respuesta.Columns.Add("f_crear")

            ' The body uses <br> line breaks, so it is meant to be read as HTML. sin_facturas_ is
            ' placed in the middle of it.
            Dim respuesta As String = "Buenos días. <br>  Adjuntamos el estado de sus facturas a fecha de hoy. <br> " + vbCrLf _
                                      + "Si necesitan preguntar por alguna factura o detectan que alguna no aparece en este listado, " _
                                      + "contéstennos sobre este correo a contabilidad.proveedores@empresa.example " _
                                      + " y les atenderemos a la mayor brevedad posible. " + vbCrLf _
                                      + "<br> " + sin_facturas_ + "<br> " _
                                      + " Saludos.<br> "


            ' Only for the supplier whose rows are selected: the default subject and text are
            ' replaced by what the user types. Answering No to an empty-text prompt leaves the
            ' whole handler. Earlier suppliers have already been mailed and logged, later ones are
            ' skipped, and no final message appears.
            If filas_elegidas Then
                asunto = InputBox("Introduce el aunto del correo",
                           "Comunicación al Proveedor")
                If asunto.Length = 0 Then
                    If MsgBox("No ha introducido ningún texto, desea continuar", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
                respuesta = InputBox("Introduce la respuesta al proveedor",
                           "Comunicación al Proveedor")
                If respuesta.Length = 0 Then
                    If MsgBox("No ha introducido ningún texto, desea continuar", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
            End If

            ' codigo is treated as 1 on success; every other value counts as a failure.
            codigo = Funciones.enviar(cuenta_mail, pass, asunto, para, cc, adjuntos, respuesta, dt, 2)
            ' One log row per attempt, whether or not it succeeded: adjuntos is left empty and
            ' enviado holds codigo.
            dt_respuesta.Rows.Add(asunto, respuesta, para, "contabilidad@empresa.example", "", codigo, _auth_id, Now)

            Funciones.insert_tabla(dt_respuesta, "lanrato_respuesta_email")
            If codigo = 1 Then enviados += 1
        Next
        ' With an empty send list enviar_a and enviados are 0 but codigo stays 0, so the error
        ' message appears. With 3 rows all returning 1 the success message reports 3 of 3.
        If codigo = 1 And enviados = enviar_a Then
            MsgBox("Se han enviado correctamente " + enviados.ToString + " email, de un total de " + enviar_a.ToString + " marcados para enviar. Proceso terminado")
        Else
            MsgBox("Se ha producido un error al enviar alguno de los correos indicados. Proceso terminado")
        End If


    End Sub
    ''' <summary>
    ''' Returns one query with the supplier's escaped cif and desde inserted four times each. desde
    ''' is not escaped, so callers pass a yyyy-MM-dd date. CTE gi holds the supplier's posted
    ''' received invoices since desde, with 'Incontabilizable' shown as 'Devuelta' and rows with an
    ''' empty MASTERID left out. CTE ce holds payment items with ControlTalones = 0 whose invoice
    ''' number and document ref both belong to that same set. The LEFT JOIN on cruzar (invoice
    ''' number, "_" and ref, e.g. F12_345) keeps invoices without a payment item, with empty payment
    ''' dates. Several items sharing a key repeat the invoice.
    ''' </summary>
    Function consulta_factura(ByVal cif As String, desde As String) As String

        ' Escaped once here; the same escaped value fills all four places.
        cif = escapar_sql(cif)

        Return "WITH ce AS (
	SELECT
		ce.NumeroEfecto,
		ce.SuFacturaNo,
		ce.DocumentoConta,
		DATE_FORMAT( IFNULL( ce.FechaEmisionTalon, ce.FechaAgrupacion ), '%d/%m/%Y' ) AS fecha_pagare_confirming,
		DATE_FORMAT( ce.FechaRemesa, '%d/%m/%Y' ) AS fecha_transferencia,
		DATE_FORMAT( ce.FechaVencimiento, '%d/%m/%Y' ) AS fecha_vto,
		CONCAT_WS( '_', ce.SuFacturaNo, ce.DocumentoConta ) AS cruzar 
	FROM
		`murano`.murano_CarteraEfectos AS ce 
	WHERE
		ce.ControlTalones = 0 
	HAVING ce.SuFacturaNo IN ( SELECT gi.INVOICEHEADER$INVOICENUMBER FROM `lanrato`.GENERAL_INDEX AS gi INNER JOIN `lanrato`.CUSTOM AS c ON c.ID_GENERAL_INDEX = gi.ID_GENERAL_INDEX WHERE gi.ACCOUNTING$ACCOUNTINGSTATUS NOT IN ( 'No_contabilizado' ) AND gi.HEADER$EDOCTYPE = 'FacturaRecibida' AND gi.PARTIES$TERCEROVATID = 'A21268180' AND gi.ACCOUNTING$DOCUMENTDESCRIPTION NOT IN ( 'CONTABILIDAD', 'CAJA ALGECIRAS' ) AND gi.PARTIES$TITULARVATID = '" + cif + "' AND gi.INVOICEHEADER$INVOICEDATE >= '" + desde + "' ) 
	AND ce.DocumentoConta IN ( SELECT gi.ACCOUNTING$DOCUMENTREFNUMBER FROM `lanrato`.GENERAL_INDEX AS gi INNER JOIN `lanrato`.CUSTOM AS c ON c.ID_GENERAL_INDEX = gi.ID_GENERAL_INDEX WHERE gi.ACCOUNTING$ACCOUNTINGSTATUS NOT IN ( 'No_contabilizado' ) AND gi.HEADER$EDOCTYPE = 'FacturaRecibida' AND gi.PARTIES$TERCEROVATID = 'A21268180' AND gi.ACCOUNTING$DOCUMENTDESCRIPTION NOT IN ( 'CONTABILIDAD', 'CAJA ALGECIRAS' ) AND gi.PARTIES$TITULARVATID = '" + cif + "' AND gi.INVOICEHEADER$INVOICEDATE >= '" + desde + "' )),
gi AS (
	SELECT
		gi.ID_GENERAL_INDEX,
		gi.ACCOUNTING$DOCUMENTREFNUMBER AS ref,
		IF(gi.ACCOUNTING$ACCOUNTINGSTATUS='Incontabilizable', 'Devuelta', gi.ACCOUNTING$ACCOUNTINGSTATUS) AS proceso,
		gi.WORKFLOW$WFDOCUMENTSTATE AS estado,
		DATE_FORMAT( gi.INVOICEHEADER$INVOICEDATE, '%d/%m/%Y' ) AS fecha_fra,
		gi.INVOICEHEADER$INVOICENUMBER AS numero_fra,
		gi.INVOICETOTALS$INVOICETOTAL AS importe,
		c.CUSTOM$VARCHAR04P AS motivo_devolucion,
		DATE_FORMAT( c.CUSTOM$DATE01P, '%d/%m/%Y' ) AS fecha_devolucion,
		CONCAT_WS( '_', gi.INVOICEHEADER$INVOICENUMBER, gi.ACCOUNTING$DOCUMENTREFNUMBER ) AS cruzar 
	FROM
		`lanrato`.GENERAL_INDEX AS gi
		INNER JOIN `lanrato`.CUSTOM AS c ON c.ID_GENERAL_INDEX = gi.ID_GENERAL_INDEX 
	WHERE
		gi.ACCOUNTING$ACCOUNTINGSTATUS NOT IN ( 'No_contabilizado' ) 
		AND gi.HEADER$EDOCTYPE = 'FacturaRecibida' 
		AND gi.PARTIES$TERCEROVATID = 'A21268180' 
		AND NOT c.CUSTOM$MASTERID = '' 
		AND gi.ACCOUNTING$DOCUMENTDESCRIPTION NOT IN ( 'CONTABILIDAD', 'CAJA ALGECIRAS' ) 
		AND gi.PARTIES$TITULARVATID = '" + cif + "' 
		AND gi.INVOICEHEADER$INVOICEDATE >= '" + desde + "')
SELECT
gi.ref,
gi.proceso,
gi.estado,
gi.fecha_fra,
gi.numero_fra, 
gi.importe,
gi.fecha_devolucion,
gi.motivo_devolucion,
ce.fecha_pagare_confirming, 
ce.fecha_transferencia,
ce.fecha_vto
FROM gi
LEFT JOIN ce ON ce.cruzar=gi.cruzar ORDER BY ref ASC;"

    End Function

    ''' <summary>
    ''' Wired to CellDoubleClick of the send list by formato_dtg case 2. It reads cif and nombre
    ''' from the clicked row and replaces the invoice grid with the result of consulta_factura for
    ''' that cif and dtp_desde.
    ''' </summary>
    Sub dgv_consulta_facturas(ByVal sender As DataGridView, ByVal e As DataGridViewCellEventArgs)
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_envio As New DataGridView
        dtg_envio = sender
        ' A double-click on a column header has no row.
        If e.RowIndex < 0 Then Exit Sub
        Dim cif As String = dtg_envio.Rows(e.RowIndex).Cells("cif").Value
        Dim proveedor As String = dtg_envio.Rows(e.RowIndex).Cells("nombre").Value
        Dim desde As String = dtp_desde.Value.ToString("yyyy-MM-dd")
        Dim dt As New DataTable
        Dim consulta As String = consulta_factura(cif, desde)
        ' An empty result still replaces the grid, leaving an empty invoice view.
        dt = Funciones.consulta_datatable(consulta)

        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_estado_facturas)
            Exit For
        Next
        gb_estado_facturas.Controls.Remove(dtg_recorrer)
        dtg_recorrer = Funciones.crear_dtg("dtg_estado_facturas")
        ' The grid keeps the cif of the supplier it shows, for the send.
        dtg_recorrer.Tag = cif
        gb_estado_facturas.Controls.Add(dtg_recorrer)
        Call formato_dtg(3, dtg_recorrer)

        Dim bs_ As New BindingSource
        bs_.DataSource = dt
        dtg_recorrer.DataSource = bs_


        ' CDate turns the yyyy-MM-dd text back into a date, which is written into the message in
        ' the local date format.
        MsgBox("Se muestra el estado de las facturas correspondiente al proveedor " + proveedor + " con C.I.F. " + cif + " desde el dia " + CDate(desde) + ". Proceso terminado.")


    End Sub


    ''' <summary>
    ''' Handles only the first checked supplier. It asks for a new address with the current one as
    ''' default, saves it to e_mail and leaves. The grid is not relisted, so it shows the old
    ''' address until the next listing.
    ''' </summary>
    Private Sub bt_cambiar_correo_Click(sender As Object, e As EventArgs) Handles bt_cambiar_correo.Click
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            Exit For
        Next
        For x As Integer = 0 To dtg_recorrer.RowCount - 1
            If CType(dtg_recorrer.Rows(x).Cells("enviar"), DataGridViewCheckBoxCell).Value = True Then
                Dim email_cambiar As String = InputBox("Introduce los correos que deseas guardar en la base de datos.",
                               "Modificar E-mail de respuesta",
                               dtg_recorrer.Rows(x).Cells("e_mail").Value)

                ' Empty input (including Cancel) or text without "@" ends the handler without
                ' saving anything.
                If email_cambiar.Length = 0 Or email_cambiar.Contains("@") = False Then
                    MsgBox("No hay datos que modificar")
                    Exit Sub
                End If
                Dim id_proveedor As Integer = dtg_recorrer.Rows(x).Cells("id_proveedor").Value

                Dim dt As New DataTable
                dt.Columns.Add("e_mail")
                dt.Columns.Add("e_crear")
                dt.Columns.Add("f_crear")
                dt.Rows.Add(email_cambiar, _auth_id, Now)
                id_proveedor = Funciones.update_insert_select_tabla(dt, "lanrato_proveedores", "id_proveedor", id_proveedor)

                MsgBox("Se ha modificado el correo")
                Exit Sub


            End If
        Next

    End Sub

    ''' <summary>
    ''' The button's Tag holds "0" while the next click checks all rows and "1" while it clears
    ''' them. With any other Tag, such as none, a click does nothing. Nothing happens when the grid
    ''' has no rows.
    ''' </summary>
    Private Sub bt_todos_ninguno_Click(sender As Object, e As EventArgs) Handles bt_todos_ninguno.Click
        Dim Funciones As New Funciones(_permisos, _auth_id)
        Dim bt_cambiartexto As New Button
        bt_cambiartexto = sender
        Dim dtg_recorrer As New DataGridView
        For Each dtg_recorrer In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            Exit For
        Next
        If dtg_recorrer.Rows.Count > 0 Then
            If bt_cambiartexto.Tag = "0" Then
                bt_cambiartexto.Text = "Desmarcar"
                bt_cambiartexto.Tag = "1"
                Funciones.marcar_checkcolum(dtg_recorrer, "enviar", 1)
            ElseIf bt_cambiartexto.Tag = "1" Then
                bt_cambiartexto.Text = "Marcar"
                bt_cambiartexto.Tag = "0"
                Funciones.marcar_checkcolum(dtg_recorrer, "enviar", 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaves an empty grid with no columns and no formato_dtg wiring. The next
    ''' bt_anadir_proveedor_Click finds it, copies no rows from it and builds the send list again
    ''' from the checked suppliers only.
    ''' </summary>
    Private Sub bt_limpiar_estado_facturas_Click(sender As Object, e As EventArgs) Handles bt_limpiar_estado_facturas.Click
        Dim Funciones As New Funciones(_permisos, _auth_id)

        Dim dtg_enviar As New DataGridView
        For Each dtg_recorrer As DataGridView In Funciones.ObtenerControles(Of DataGridView)(gb_proveedores_envio)
            gb_proveedores_envio.Controls.Remove(dtg_recorrer)
            Exit For
        Next
        dtg_enviar = Funciones.crear_dtg("dtg_proveedores_envio")
        gb_proveedores_envio.Controls.Add(dtg_enviar)
    End Sub

#End Region


End Class
