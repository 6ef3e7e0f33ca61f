''' <summary>
''' Lists supplier payment items (promissory notes, transfers or confirming) from the ERP accounting
''' tables, lets the user choose suppliers, and emails each chosen supplier the invoices paid,
''' logging every mail. The radio buttons in tlp_pagare_transferencia select the mode through their
''' Tag (0, 1 or 2). seleccionar_pagare_transferencia rebuilds tlp_valor_inicial with either a
''' starting note-number text box or a date picker, and each handler re-reads the checked radio and
''' that input before building SQL through the consulta_* functions. Grids are never kept in fields:
''' each handler takes the first DataGridView in its group box, removes it and adds a fresh one from
''' crear_dtg, so the lists live only in the controls. Selected maturity-date buttons become an IN
''' clause for the note queries, and the send list in gb_proveedores_envio, built by the add and
''' remove buttons, is what bt_enviar_Click mails.
''' </summary>
Public Class Remesas_Pagares
    ''' <summary>
    ''' _auth_id is passed to every Funciones helper and is stored in the e_crear column of every
    ''' row this form inserts or updates.
    ''' </summary>
    Public _auth_id As String
    Public _id_acceso As Integer
    Public _permisos As ArrayList
    ''' <summary>
    ''' cuenta_mail and pass are handed unchanged to Funciones.enviar for each mail; nothing in this
    ''' class assigns them.
    ''' </summary>
    Public cuenta_mail As String
    Public pass As String
    ''' <summary>
    ''' Passed to every Formatos_dtg instance created here, both in the Load handler and in
    ''' formato_dtg.
    ''' </summary>
    Public id_cuenta_mail_solvirel As Integer
    Dim para As String = ""
    Dim asunto As String = ""
    Dim factura As String = ""
    Dim empresa As String = ""
    Dim texto_por_defecto As String = ""
    Dim list_cc As New List(Of String)
    Dim list_adjuntos As New List(Of Hashtable)

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    ''' <summary>
    ''' id_acceso arrives as a String and is converted implicitly when it is stored in the Integer
    ''' field, so a non-numeric value raises an InvalidCastException here.
    ''' </summary>
    Public Sub New(_auth_id As String, id_acceso As String, permisos As ArrayList)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        Me._auth_id = _auth_id
        Me._id_acceso = id_acceso
        Me._permisos = permisos
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
    ''' <summary>
    ''' CheckedChanged fires on the radio being unchecked as well as on the one being checked, so
    ''' all three share one handler, and that handler acts only when its sender is checked.
    ''' </summary>
    Private Sub Remesas_Pagares_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim _Formato_dtg As New Formatos_dtg(_permisos, _auth_id, id_cuenta_mail_solvirel)

        AddHandler dtg_pagares.DataBindingComplete, AddressOf _Formato_dtg.dgv_DataBindingComplete_cuenta_pagares
        AddHandler rb_pagare.CheckedChanged, AddressOf seleccionar_pagare_transferencia
        AddHandler rb_transferencia.CheckedChanged, AddressOf seleccionar_pagare_transferencia
        AddHandler rb_confirming.CheckedChanged, AddressOf seleccionar_pagare_transferencia


    End Sub

    ''' <summary>
    ''' An empty CIF makes consulta_pagares_transferencias add no supplier condition, so the grid
    ''' shows items for every supplier.
    ''' </summary>
    Private Sub bt_filtro_pagares_sage_Click(sender As Object, e As EventArgs) Handles bt_filtro_pagares_sage.Click
        Dim proveedor As String = ""
        listar_pagares(proveedor)
    End Sub

    Private Sub dtg_pagares_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)

    End Sub
    ''' <summary>
    ''' Rebuilds the supplier grid for the current mode and start value. Rows come from
    ''' consulta_proveedores and get an "enviar" checkbox column used by the add, change-mail and
    ''' mark-all buttons.
    ''' </summary>
    Private Sub bt_proveedores_pagares_Click(sender As Object, e As EventArgs) Handles bt_proveedores_pagares.Click

        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_prov As New DataGridView
        ' Only the first grid found is removed; the loop stops after one match.
        For Each dtg_ As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            dtg_prov = dtg_
            gb_proveedores.Controls.Remove(dtg_prov)
            Exit For
        Next

        Dim dtg_proveedores_nuevo As New DataGridView
        dtg_proveedores_nuevo = _funciones.crear_dtg("dtg_proveedores")
        gb_proveedores.Controls.Add(dtg_proveedores_nuevo)

        Dim valor_inical As String = ""
        Dim pt As Integer = 0
        ' The mode is the Tag of the first checked radio. If none is checked, pt stays 0, which
        ' means note mode. Tags must convert to an Integer.
        For Each rb As RadioButton In _funciones.ObtenerControles(Of RadioButton)(tlp_pagare_transferencia)
            Dim rb_verif As New RadioButton
            rb_verif = rb
            If rb_verif.Checked = True Then
                pt = rb_verif.Tag
                Exit For
            End If
        Next
        If pt = 0 Then
            Dim tb_num_pagare_inicial As New TextBox
            ' The text box is found by its name. If it is absent, the fresh empty TextBox is used
            ' instead, and its "" fails IsNumeric.
            For Each tb As Control In _funciones.ObtenerControles(Of TextBox)(tlp_valor_inicial)
                If tb.Name = "tb_n_pagare" Then
                    tb_num_pagare_inicial = tb
                End If
            Next

            ' IIf evaluates both branches and yields "-1" when the text is not numeric. The
            ' comparison that follows converts the string to a number: "abc" gives "-1" and shows
            ' the message, and "1500" passes on as "1500". A typed "-1" is rejected the same way.
            valor_inical = IIf(IsNumeric(tb_num_pagare_inicial.Text), tb_num_pagare_inicial.Text, -1)
            If valor_inical = -1 Then
                MsgBox("Introduzca un número de pagaré inicial.")
                Exit Sub
            End If
        ElseIf pt = 1 Or pt = 2 Then
            Dim fecha_transferencia As New DateTimePicker
            For Each tp As Control In _funciones.ObtenerControles(Of DateTimePicker)(tlp_valor_inicial)
                If tp.Name = "dtp_fecha_trasferencia" Then
                    fecha_transferencia = tp
                End If
            Next
            ' The yyyy-MM-dd text is compared as a literal against FechaRemesa or FechaAgrupacion
            ' in the queries.
            valor_inical = fecha_transferencia.Value.ToString("yyyy-MM-dd")
        End If

        Dim consulta_prov As String = consulta_proveedores(pt, valor_inical)
        Dim dt_proveedores As New DataTable
        dt_proveedores = _funciones.consulta_datatable(consulta_prov)

        ' Formatting handlers are attached before the BindingSource is assigned so that their
        ' DataBindingComplete code runs on this binding.
        dtg_proveedores_nuevo.DataSource = Nothing
        formato_dtg(1, dtg_proveedores_nuevo)

        Dim bds As New BindingSource
        bds.DataSource = dt_proveedores
        dtg_proveedores_nuevo.DataSource = bds
        _funciones.crear_dtg_checkcolum(dtg_proveedores_nuevo, "enviar", 1)
    End Sub
    ''' <summary>
    ''' Builds the item query for one supplier (cif) or for all suppliers (cif = ""). Mode 0 starts
    ''' from a note number and uses the maturity filter; modes 1 and 2 match a single remittance or
    ''' grouping date.
    ''' </summary>
    Public Function consulta_pagares_transferencias(cif As String, pt As Integer, valor_inicial As String) As String
        Dim cadena_cif As String = ""
        If Not cif = "" Then
            ' Backslashes and single quotes are doubled so the CIF stays inside its quoted
            ' literal; for example O'X becomes O''X.
            cif = cif.Replace("\", "\\").Replace("'", "''")
            ' In mode 0 the supplier condition is the whole WHERE of the outer query. In modes 1
            ' and 2 it is placed inside an existing WHERE with a trailing AND, before the date
            ' parentheses.
            If pt = 0 Then
                cadena_cif = " WHERE p.CifDni = '" & cif & "'"
            ElseIf pt = 1 Or pt = 2 Then
                cadena_cif = " p.CifDni = '" & cif & "' AND "
            End If
        End If
        ' Returns "" or " AND FechaVencimiento IN (...) ", which is appended inside the inner
        ' subquery of the mode-0 query only.
        Dim cadena_vencimientos As String = lista_vencimientos_incluidos()
        Dim consulta As String

        ' w keeps pending items (Prevision 'P', ControlTalones 0) whose grouping number belongs to
        ' a group with a note number at or above the start, one row per SuFacturaNo. t re-attaches
        ' the note number, and p adds supplier data with the local e-mail. Window f gives a
        ' running total per note, and g gives a running total per supplier, both ordered by note
        ' number.
        If pt = 0 Then
            consulta = "With w As (Select Prevision, DocumentoConta, ImportePendiente, NumEfectoAgrupacion_, CodigoEmpresa, FechaVencimiento, ControlTalones, NumeroTalon, NumeroEfecto, 
SuFacturaNo, CodigoClienteProveedor FROM `murano`.murano_CarteraEfectos WHERE Prevision = 'P' AND CodigoEmpresa = 1001 AND ControlTalones = 0 AND NumEfectoAgrupacion_ IN 
(SELECT NumEfectoAgrupacion_ FROM `murano`.murano_CarteraEfectos WHERE NumeroTalon >= " & valor_inicial & cadena_vencimientos & ") GROUP BY SuFacturaNo),
p as (SELECT DISTINCT p.CodigoProveedor, p.CifDni, p.RazonSocial, up.e_mail, p.Domicilio As Domicilio1, p.CodigoPostal As CodigoPostal1, p.Municipio As Municipio1, p.Provincia AS Provincia1 
FROM `murano`.murano_Proveedores As p LEFT JOIN lanrato_proveedores As up On up.cif=p.CifDni AND up.f_eliminar IS NULL WHERE p.CodigoEmpresa = 1001)
SELECT DISTINCT
p.CifDni,
p.RazonSocial,
p.E_mail,
t.NumeroTalon,
ce.SuFacturaNo,
ce.FechaVencimiento,
p.Domicilio1,
p.CodigoPostal1,
p.Municipio1,
p.Provincia1,
CONCAT(ROUND(ce.ImportePendiente, 2), ' €') as ImporteFactura,
sum(ROUND(ce.ImportePendiente, 2)) over (f order by t.NumeroTalon rows unbounded preceding) As Total_efecto,
sum(ROUND(ce.ImportePendiente, 2)) over (g order by t.NumeroTalon rows unbounded preceding) as Total_proveedor
From w As ce 
Left Join p ON ce.CodigoClienteProveedor = p.CodigoProveedor
Left Join(SELECT NumEfectoAgrupacion_, NumeroTalon FROM `murano`.murano_CarteraEfectos WHERE NumeroTalon >= " & valor_inicial & ") as t on t.NumEfectoAgrupacion_= ce.NumEfectoAgrupacion_
" & cadena_cif & " window f as (PARTITION BY t.NumeroTalon), g as (PARTITION BY p.CifDni);"
        ElseIf pt = 1 Or pt = 2 Then
            ' Selects items whose remittance or grouping date equals the chosen day, with the bank
            ' name from the bank table. bt_enviar_Click reads the Banco column for the confirming
            ' text and then drops it before mailing.
            consulta = "SELECT
c.SuFacturaNo,
CONCAT(ROUND(c.ImporteEfecto, 2), ' €') as ImporteEfecto,
IFNULL(c.FechaAgrupacion, c.FechaRemesa) as FechaTransferencia,
c.FechaVencimiento,
p.RazonSocial,
f.Banco
FROM
`murano`.murano_CarteraEfectos as c
LEFT JOIN `murano`.murano_Proveedores as p ON c.CodigoClienteProveedor = p.CodigoProveedor
LEFT JOIN `lanrato`.BralaTro_Bancos_Sage as f ON f.CodigoCuenta = c.BancoRemesa 
WHERE
c.NumeroOrdenEfecto <> 100 AND
p.CodigoEmpresa = 1001 AND
c.CodigoEmpresa = 1001 AND
" & cadena_cif & " (
c.FechaRemesa = '" & valor_inicial & "' OR
c.FechaAgrupacion = '" & valor_inicial & "') 
ORDER BY
c.Ejercicio ASC,
c.SuFacturaNo ASC"

        End If

        ' If pt is not 0, 1 or 2, consulta is never assigned and Nothing is returned.
        Return consulta
    End Function
    ''' <summary>
    ''' Returns one row per supplier with pending items. Because lanrato_proveedores is left-joined,
    ''' a supplier with no local row still passes the f_eliminar test, with null id_proveedor and
    ''' e_mail. is_habitual 0 is shown as NULL. When valor_inicial is empty the function shows a
    ''' message and returns Nothing.
    ''' </summary>
    Public Function consulta_proveedores(pt As Integer, valor_inicial As String) As String
        Dim consulta As String
        ' Returns Nothing here. bt_proveedores_pagares_Click passes that to consulta_datatable
        ' unchanged.
        If valor_inicial = "" Then
            MsgBox("Introduzca un número de pagaré inicial.")
            Exit Function
        End If
        Dim cadena_vencimientos As String = lista_vencimientos_incluidos()
        Dim cadena_envio As String = ""
        ' The inner query yields supplier codes. Only mode 0 applies the maturity filter; modes 1
        ' and 2 filter by date.
        If pt = 0 Then
            cadena_envio = "SELECT DISTINCT CodigoClienteProveedor FROM `murano`.murano_CarteraEfectos WHERE Prevision = 'P' AND CodigoEmpresa = 1001 AND ControlTalones = 0 AND NumEfectoAgrupacion_ IN 
(SELECT NumEfectoAgrupacion_ FROM `murano`.murano_CarteraEfectos WHERE NumeroTalon >= " & valor_inicial & cadena_vencimientos & ")"
        ElseIf pt = 1 Or pt = 2 Then
            cadena_envio = "SELECT DISTINCT CodigoClienteProveedor FROM `murano`.murano_CarteraEfectos WHERE Prevision = 'P' AND CodigoEmpresa = 1001 AND ControlTalones = 0 AND (FechaRemesa = '" & valor_inicial & "' OR FechaAgrupacion = '" & valor_inicial & "')"
        End If
        ' The cif column produced here is what Remesa_proveedor_seleccionado and bt_enviar_Click
        ' read. The five columns also fix the position of the checkbox column that
        ' bt_quitar_proveedor_Click reads by index.
        consulta = "WITH w as (" & cadena_envio & " GROUP BY CodigoClienteProveedor),
p as (SELECT DISTINCT p.CodigoProveedor, p.CifDni FROM `murano`.murano_Proveedores as p WHERE p.CodigoEmpresa = 1001)
SELECT DISTINCT IFNULL(u.cif, p.CifDni) as cif, u.id_proveedor, u.nombre, u.e_mail, if(u.is_habitual=0, NULL, u.is_habitual) as is_habitual
FROM w
LEFT JOIN p ON p.CodigoProveedor =w.CodigoClienteProveedor
LEFT JOIN lanrato_proveedores as u ON u.cif = p.CifDni 
WHERE u.f_eliminar IS NULL;"

        Return consulta
    End Function
    ''' <summary>
    ''' Lists the distinct maturity dates of the pending items reached from the starting note
    ''' number, without any maturity filter. filtrar_vencimientos turns them into buttons.
    ''' </summary>
    Public Function consulta_vencimientos(pagare_inicial As String) As String
        Dim consulta As String
        If pagare_inicial = -1 Or pagare_inicial = "" Then
            MsgBox("Introduzca un número de pagaré inicial.")
            Exit Function
        End If
        ' The split literals join into the same table name used by the other queries.
        consulta = "SELECT DISTINCT FechaVencimiento FROM `murano`.muran" &
        "o_CarteraEfectos WHERE Prevision = 'P' AND CodigoEmpresa = 1001 AND ControlTalones = 0 
AND NumEfectoAgrupacion_ IN ( SELECT NumEfectoAgrupacion_ FROM `mu" &
        "rano`.murano_CarteraEfectos WHERE NumeroTalon >= " & pagare_inicial & ") ;"
        Return consulta
    End Function
    ''' <summary>
    ''' proveedor is a CIF, or "" for all suppliers. The mode and start value are read again from
    ''' the controls on every call.
    ''' </summary>
    Public Sub listar_pagares(proveedor As String)

        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim valor_inicial As String = ""
        Dim pt As Integer = 0
        For Each rb As RadioButton In _funciones.ObtenerControles(Of RadioButton)(tlp_pagare_transferencia)
            Dim rb_verif As New RadioButton
            rb_verif = rb
            If rb_verif.Checked = True Then
                pt = rb_verif.Tag
                Exit For
            End If
        Next
        If pt = 0 Then
            Dim tb_num_pagare_inicial As New TextBox
            For Each tb As Control In _funciones.ObtenerControles(Of TextBox)(tlp_valor_inicial)
                If tb.Name = "tb_n_pagare" Then
                    tb_num_pagare_inicial = tb
                End If
            Next

            valor_inicial = IIf(IsNumeric(tb_num_pagare_inicial.Text), tb_num_pagare_inicial.Text, -1)
            If valor_inicial = -1 Then
                MsgBox("Introduzca un número de pagaré inicial.")
                Exit Sub
            End If
        ElseIf pt = 1 Or pt = 2 Then
            Dim fecha_transferencia As New DateTimePicker
            For Each tp As Control In _funciones.ObtenerControles(Of DateTimePicker)(tlp_valor_inicial)
                If tp.Name = "dtp_fecha_trasferencia" Then
                    fecha_transferencia = tp
                End If
            Next
            valor_inicial = fecha_transferencia.Value.ToString("yyyy-MM-dd")
        End If
        ' Reached only when the Tag is outside 0 to 2; nothing is queried then.
        If valor_inicial = "" Then
            Exit Sub
        End If
        Dim consulta_pagares As String = consulta_pagares_transferencias(proveedor, pt, valor_inicial)
        Dim dt_pagares As New DataTable
        dt_pagares = _funciones.consulta_datatable(consulta_pagares)
        Dim dtg_pagare As New DataGridView

        ' The first grid in gb_pagares is removed and disposed before a new one is added. If the
        ' box has no grid, the placeholder created above is what gets removed and disposed.
        For Each dtg As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_pagares)
            dtg_pagare = dtg
            Exit For
        Next
        gb_pagares.Controls.Remove(dtg_pagare)
        dtg_pagare.Dispose()
        dtg_pagare = _funciones.crear_dtg("dtg_pagares")
        gb_pagares.Controls.Add(dtg_pagare)

        ' Format 3 alternates row colours only and attaches no double-click handler.
        formato_dtg(3, dtg_pagare)
        Dim bds As New BindingSource
        bds.DataSource = dt_pagares
        dtg_pagare.DataSource = bds
        If pt = 0 Then
            MsgBox("Se muestran los pagares generados desde el número " & valor_inicial & ". " & "Proceso terminado.")
        ElseIf pt = 1 Then
            MsgBox("Se muestran las trasferencias generadas desde la fecha " & valor_inicial & ". " & "Proceso terminado.")
        ElseIf pt = 2 Then
            MsgBox("Se muestran los confirming generados desde la fecha " & valor_inicial & ". " & "Proceso terminado.")
        End If

    End Sub
    ''' <summary>
    ''' Merges the checked supplier rows that have an e-mail into the send list, keeping the rows
    ''' already there and skipping ids already present.
    ''' </summary>
    Private Sub bt_anadir_proveedor_Click(sender As Object, e As EventArgs) Handles bt_anadir_proveedor.Click
        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_ As New DataGridView
        For Each dtg As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            dtg_ = dtg
            Exit For
        Next

        Dim dt_envios As New DataTable
        ' The send table takes the supplier grid's columns minus "enviar". Cells are then copied
        ' by position, so the kept columns must be the first ones in grid order.
        For Each cl As DataGridViewColumn In dtg_.Columns
            Dim dc As New DataColumn(cl.Name)
            If Not cl.Name = "enviar" Then
                dt_envios.Columns.Add(dc)
            End If
        Next

        Dim dtg_env As New DataGridView
        ' The current send-list rows are copied in first. That grid is then removed, and a new one
        ' replaces it below.
        For Each dtg_env_ As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_proveedores_envio)
            dtg_env = dtg_env_
            For Each filas As DataGridViewRow In dtg_env.Rows
                Dim nueva_fila As DataRow
                nueva_fila = dt_envios.NewRow
                For i As Integer = 0 To dt_envios.Columns.Count - 1
                    nueva_fila(i) = filas.Cells(i).Value
                Next
                dt_envios.Rows.Add(nueva_fila)
            Next
            gb_proveedores_envio.Controls.Remove(dtg_env)
            Exit For
        Next
        Dim dtg_proveedores_nuevo As New DataGridView
        dtg_proveedores_nuevo = _funciones.crear_dtg("dtg_proveedores_envio")
        gb_proveedores_envio.Controls.Add(dtg_proveedores_nuevo)
        For i As Integer = 0 To dtg_.RowCount - 1
            Dim check_ As DataGridViewCheckBoxCell = dtg_.Rows(i).Cells("enviar")
            Dim verif As Boolean = True
            ' DBNull.ToString gives "", so rows with a null e-mail are skipped as well. Because
            ' e_mail comes from the local supplier table, a supplier without a local row never
            ' passes this check.
            If dtg_.Rows(i).Cells("e_mail").Value.ToString.Length = 0 Then
                verif = False
            End If

            If check_.Value = True And verif = True Then
                Dim nueva_fila As DataRow = dt_envios.NewRow
                For ii As Integer = 0 To dt_envios.Columns.Count - 1
                    nueva_fila(ii) = dtg_.Rows(i).Cells(ii).Value
                Next
                Dim fila_existente As Boolean = False
                For Each fila As DataRow In dt_envios.Rows
                    ' Duplicates are detected by id_proveedor. Checking a supplier that is already
                    ' listed and adding again still leaves one row.
                    If fila("id_proveedor") = nueva_fila("id_proveedor") Then
                        fila_existente = True
                        Exit For
                    End If
                Next
                If fila_existente = False Then
                    dt_envios.Rows.Add(nueva_fila)
                End If
            End If

        Next
        ' Format 2 gives the send grid the same double-click listing as the supplier grid. Its
        ' "eliminar" checkbox column is added after binding.
        formato_dtg(2, dtg_proveedores_nuevo)
        Dim bds As New BindingSource
        bds.DataSource = dt_envios
        dtg_proveedores_nuevo.DataSource = bds
        _funciones.crear_dtg_checkcolum(dtg_proveedores_nuevo, "eliminar", 0)

    End Sub

    ''' <summary>
    ''' Rebuilds the send list, keeping only the rows whose "eliminar" box is not checked.
    ''' </summary>
    Private Sub bt_quitar_proveedor_Click(sender As Object, e As EventArgs) Handles bt_quitar_proveedor.Click
        Dim _funciones As New Funciones(_permisos, _auth_id)

        Dim dtg_env As New DataGridView
        For Each dtg_env_ As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_proveedores_envio)
            dtg_env = dtg_env_
            Exit For
        Next

        Dim dt_envios As New DataTable
        For Each cl As DataGridViewColumn In dtg_env.Columns
            Dim dc As New DataColumn(cl.Name)
            If Not cl.Name = "eliminar" Then
                dt_envios.Columns.Add(dc)
            End If
        Next

        For Each filas As DataGridViewRow In dtg_env.Rows
            ' Index 5 is the "eliminar" column, which follows the five data columns from
            ' consulta_proveedores (cif, id_proveedor, nombre, e_mail, is_habitual).
            If Not CType(filas.Cells(5), DataGridViewCheckBoxCell).Value = True Then
                Dim nueva_fila As DataRow
                nueva_fila = dt_envios.NewRow
                For i As Integer = 0 To dt_envios.Columns.Count - 1

                    nueva_fila(i) = filas.Cells(i).Value
                Next
                dt_envios.Rows.Add(nueva_fila)
            End If
        Next
        gb_proveedores_envio.Controls.Remove(dtg_env)

        dtg_env = _funciones.crear_dtg("dtg_proveedores_envio")
        gb_proveedores_envio.Controls.Add(dtg_env)
        formato_dtg(2, dtg_env)
        Dim bds As New BindingSource
        bds.DataSource = dt_envios
        dtg_env.DataSource = bds
        _funciones.crear_dtg_checkcolum(dtg_env, "eliminar", 0)

    End Sub

    ''' <summary>
    ''' Creates a local supplier from three prompts. Inputs are not validated, and a cancelled
    ''' prompt yields "".
    ''' </summary>
    Private Sub bt_nuevo_proveedor_Click(sender As Object, e As EventArgs) Handles bt_nuevo_proveedor.Click
        Dim cif As String = ""
        Dim nombre As String = ""
        Dim email As String = ""
        Dim habitual As String = "0"
        cif = InputBox("Introduce el C.I.F. del proveedor")
        nombre = InputBox("Introduce el nombre del proveedor")
        email = InputBox("Introduce el email del proveedor")

        ' Only Yes marks the supplier as habitual; No and Cancel both keep "0".
        If MsgBox("¿Quiere guardarlo como proveedor habitual?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
            habitual = "1"
        End If

        Dim dt_proveedor As New DataTable
        dt_proveedor.Columns.Add("cif")
        dt_proveedor.Columns.Add("nombre")
        dt_proveedor.Columns.Add("e_mail")
        dt_proveedor.Columns.Add("is_habitual")
        dt_proveedor.Columns.Add("e_crear")
        dt_proveedor.Columns.Add("f_crear")

        dt_proveedor.Rows.Add(cif, nombre, email, habitual, _auth_id, Now)
        Dim _funciones As New Funciones(_permisos, _auth_id)
        ' The row is inserted only on Yes; No and Cancel both discard it.
        If MsgBox("¿Quiere guardarlo el proveedor?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
            _funciones.insert_tabla(dt_proveedor, "lanrato_proveedores")
            MsgBox("Se ha creado el proveedor")
        Else
            MsgBox("Se ha cancelado la creacion del proveedor")
        End If
    End Sub

    ''' <summary>
    ''' Changes the e-mail of the first checked supplier only. Every branch leaves the loop after
    ''' one row, and an invalid entry ends the handler.
    ''' </summary>
    Private Sub bt_cambiar_correo_Click(sender As Object, e As EventArgs) Handles bt_cambiar_correo.Click
        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_prov As New DataGridView
        For Each dtg_ As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            dtg_prov = dtg_
            Exit For
        Next
        For i As Integer = 0 To dtg_prov.RowCount - 1
            If CType(dtg_prov.Rows(i).Cells("enviar"), DataGridViewCheckBoxCell).Value = True Then
                Dim mail_importar As String = InputBox("Introduce los correos que deseas guardar en la base de datos.", "Modificar E-mail de respuesta", dtg_prov.Rows(i).Cells("e_mail").Value.ToString)
                'InputBox:funcionalidades
                'Si das a cancelar no cambia el mail
                'Si no pones nada pone mensaje de error
                'Si pones un mail válido cambiara el mail al que has escrito
                If (mail_importar.Length = 0) Or (Not mail_importar.Contains("@")) Then
                    MsgBox("No hay datos que modificar")
                    Exit Sub
                End If
                Dim dt_proveedor_cambio As New DataTable
                dt_proveedor_cambio.Columns.Add("e_mail")
                dt_proveedor_cambio.Columns.Add("e_crear")
                dt_proveedor_cambio.Columns.Add("f_crear")
                dt_proveedor_cambio.Rows.Add(mail_importar, _auth_id, Now)
                ' A supplier of the ERP with no local row gets one, with its cif.
                If IsDBNull(dtg_prov.Rows(i).Cells("id_proveedor").Value) Then
                    dt_proveedor_cambio.Columns.Add("cif")
                    dt_proveedor_cambio.Rows(0)("cif") = dtg_prov.Rows(i).Cells("cif").Value
                    _funciones.insert_tabla(dt_proveedor_cambio, "lanrato_proveedores")
                    MsgBox("Se ha modificado el correo")
                    Exit For
                End If
                ' A supplier that already has a local row is updated in place, keyed by its
                ' id_proveedor, with the new e-mail and author.
                Dim id_proveedor As Integer = CType(dtg_prov.Rows(i).Cells("id_proveedor").Value, Integer)
                id_proveedor = _funciones.update_insert_select_tabla(dt_proveedor_cambio, "lanrato_proveedores", "id_proveedor", id_proveedor)
                MsgBox("Se ha modificado el correo")
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' id_ 1 is the supplier grid, 2 is the send grid, and 3 is the item grid. Each call creates
    ''' its own Formatos_dtg, which the attached handlers keep in use.
    ''' </summary>
    Public Sub formato_dtg(id_ As Integer, dtg As DataGridView)

        Dim _Formato_dtg As New Formatos_dtg(_permisos, _auth_id, id_cuenta_mail_solvirel)
        dtg.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        ' This hides the blank new-row line, so RowCount equals the data rows the loops in this
        ' form iterate.
        dtg.AllowUserToAddRows = False
        Select Case id_
            Case 1
                AddHandler dtg.DataBindingComplete, AddressOf _Formato_dtg.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf _Formato_dtg.dgv_DataBindingComplete_ocultar_id
                ' A double-click on a supplier row lists that supplier's items through
                ' Remesa_proveedor_seleccionado.
                AddHandler dtg.CellDoubleClick, AddressOf Remesa_proveedor_seleccionado
            Case 2
                AddHandler dtg.DataBindingComplete, AddressOf _Formato_dtg.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf _Formato_dtg.dgv_DataBindingComplete_ocultar_id
                AddHandler dtg.CellDoubleClick, AddressOf Remesa_proveedor_seleccionado
            Case 3
                AddHandler dtg.DataBindingComplete, AddressOf _Formato_dtg.dgv_DataBindingComplete_solo_alternar_color_filas
        End Select

    End Sub
    ''' <summary>
    ''' Uses the row's CIF to reload the item grid for that supplier alone.
    ''' </summary>
    Public Sub Remesa_proveedor_seleccionado(sender As DataGridView, e As DataGridViewCellEventArgs)
        ' A double-click on a column header has no row.
        If e.RowIndex < 0 Then Exit Sub

        Dim cif As String = sender.Rows(e.RowIndex).Cells("cif").Value
        listar_pagares(cif)
    End Sub
    ''' <summary>
    ''' Empties the send list by swapping in a new unformatted grid with no columns. bt_enviar_Click
    ''' then finds zero rows.
    ''' </summary>
    Private Sub bt_limpiar_envio_pagares_Click(sender As Object, e As EventArgs) Handles bt_limpiar_envio_pagares.Click
        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_ As New DataGridView
        For Each dtg As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_proveedores_envio)
            dtg_ = dtg
            gb_proveedores_envio.Controls.Remove(dtg_)
            Exit For
        Next
        dtg_ = _funciones.crear_dtg("dtg_proveedores_envio")
        gb_proveedores_envio.Controls.Add(dtg_)
    End Sub

    ''' <summary>
    ''' For each row of the send list, queries that supplier's items, mails them as a table and logs
    ''' the attempt in the local mail log table.
    ''' </summary>
    Private Sub bt_enviar_Click(sender As Object, e As EventArgs) Handles bt_enviar.Click
        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim resultado As Integer = 0
        Dim dtg_ As New DataGridView
        For Each dtg As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_proveedores_envio)
            dtg_ = dtg
            Exit For
        Next
        ' envios counts every listed row, including suppliers that end up with no items. It is
        ' used only in the final message.
        Dim envios As Integer = dtg_.RowCount
        Dim confirmacion As Integer = 0
        Dim fallidos As Integer = 0

        Dim valor_inicial As String = ""
        Dim pt As Integer = 0
        For Each rb As RadioButton In _funciones.ObtenerControles(Of RadioButton)(tlp_pagare_transferencia)
            Dim rb_verif As New RadioButton
            rb_verif = rb
            If rb_verif.Checked = True Then
                pt = rb_verif.Tag
                Exit For
            End If
        Next
        If pt = 0 Then
            Dim tb_num_pagare_inicial As New TextBox
            For Each tb As Control In _funciones.ObtenerControles(Of TextBox)(tlp_valor_inicial)
                If tb.Name = "tb_n_pagare" Then
                    tb_num_pagare_inicial = tb
                End If
            Next

            valor_inicial = IIf(IsNumeric(tb_num_pagare_inicial.Text), tb_num_pagare_inicial.Text, -1)
            If valor_inicial = -1 Then
                MsgBox("Introduzca un número de pagaré inicial.")
                Exit Sub
            End If
        ElseIf pt = 1 Or pt = 2 Then
            Dim fecha_transferencia As New DateTimePicker
            For Each tp As Control In _funciones.ObtenerControles(Of DateTimePicker)(tlp_valor_inicial)
                If tp.Name = "dtp_fecha_trasferencia" Then
                    fecha_transferencia = tp
                End If
            Next
            valor_inicial = fecha_transferencia.Value.ToString("yyyy-MM-dd")
        End If


        For i As Integer = 0 To dtg_.RowCount - 1
            ' This check sits inside the loop, so an empty start value stops the run before the
            ' first supplier is processed.
            If valor_inicial = "" Then
                MsgBox("Introduzca un número de pagaré inicial.")
                Exit Sub
            End If
            Dim cif As String = dtg_.Rows(i).Cells("cif").Value
            Dim dt_pagares_transferencias As New DataTable
            Dim consulta_pagares As String = consulta_pagares_transferencias(cif, pt, valor_inicial)
            dt_pagares_transferencias = _funciones.consulta_datatable(consulta_pagares)

            Dim email_proveedor As String = dtg_.Rows(i).Cells("e_mail").Value
            Dim asunto As String = ""
            Dim texto As String = ""
            Dim buenos_dias_tardes As String
            ' The greeting depends on the local time of day, with 14:00 as the cut-off.
            If TimeOfDay < CDate("14:00:00") Then
                buenos_dias_tardes = "Bueno dias"

            Else
                buenos_dias_tardes = "Buenas tardes"
            End If
            If pt = 0 Then
                asunto = "Pagarés enviados"
                ' Mode 0 dates the text with today. Modes 1 and 2 use the chosen transfer or
                ' confirming date.
                texto = buenos_dias_tardes & ". " & "<br> " & " Con fecha " & Today.ToShortDateString & " se han enviado los pagarés correspondientes a las siguientes facturas. "
            ElseIf pt = 1 Then
                asunto = "Abono Factura por Transferencia"
                texto = buenos_dias_tardes & ". " & "<br> " & " Con fecha " & CDate(valor_inicial).ToShortDateString & " se han abonado mediante transferencia las siguientes facturas. "
            ElseIf pt = 2 Then
                Dim banco_confirming As String = ""
                ' The first non-empty Banco value names the confirming bank. If none is found, the
                ' parentheses stay empty.
                For Each dar_f In dt_pagares_transferencias.Rows
                    If Not IsDBNull(dar_f("Banco")) Then
                        banco_confirming = dar_f("Banco")
                        If Not banco_confirming.Length = 0 Then
                            Exit For
                        End If
                    End If
                Next
                asunto = "Abono Factura por Confirming"
                texto = buenos_dias_tardes & ". " & "<br> " & " Con fecha " & CDate(valor_inicial).ToShortDateString & " se han abonado mediante confirming (" & banco_confirming & ") las siguientes facturas. "
                ' The column is dropped so the mailed table carries no bank column.
                dt_pagares_transferencias.Columns.Remove("Banco")
            End If

            Dim destinatarios_cc As New List(Of String)
            destinatarios_cc.Add("contabilidad.proveedores@empresa.example")
            Dim li_adjuntos As New List(Of String)
            ' A supplier with no rows gets only a message here: no mail and no log row, and
            ' confirmacion is not increased.
            If dt_pagares_transferencias.Rows.Count = 0 Then
                MsgBox(" No hay registros pendientes de comunicar a " & email_proveedor & ".")
            Else

                Dim dt_registro_correo As New DataTable
                dt_registro_correo.Columns.Add("asunto")
                dt_registro_correo.Columns.Add("texto")
                dt_registro_correo.Columns.Add("para")
                dt_registro_correo.Columns.Add("concopia")
                dt_registro_correo.Columns.Add("adjuntos")
                dt_registro_correo.Columns.Add("enviado")
                dt_registro_correo.Columns.Add("e_crear")
                dt_registro_correo.Columns.Add("f_crear")
                ' The mode argument 2 and the items table go to enviar. A result of 1 is counted
                ' as success, and the value is also stored as the log's enviado column.
                resultado = _funciones.enviar(cuenta_mail, pass, asunto, email_proveedor, destinatarios_cc, li_adjuntos, texto, dt_pagares_transferencias, 2)
                dt_registro_correo.Rows.Add(asunto, texto, email_proveedor, "contabilidad.proveedores@empresa.example", "", resultado, _auth_id, Now)
                _funciones.insert_tabla(dt_registro_correo, "lanrato_respuesta_email")
                confirmacion += 1
                If resultado <> 1 Then fallidos += 1
            End If

        Next
        ' resultado holds the last send's result. Example: three rows, where two are mailed with
        ' result 1 and one has no items, gives "2 email, de un total de 3". If no row had items,
        ' resultado stays 0 and the error text is shown.
        If resultado = 1 And fallidos = 0 Then
            MsgBox("Se han enviado correctamente " & confirmacion & " email, de un total de " & envios & " marcados para enviar. Proceso terminado")
        Else
            MsgBox("Se ha producido un error al enviar alguno de los correos indicados. Proceso terminado")
        End If

    End Sub

    ''' <summary>
    ''' The button's string Tag drives the toggle: "0" marks every "enviar" box and "1" clears them,
    ''' each time flipping the label. An empty grid leaves everything unchanged.
    ''' </summary>
    Private Sub bt_todos_ninguno_Click(sender As Object, e As EventArgs) Handles bt_todos_ninguno.Click
        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim bt As New Button
        bt = sender
        Dim dtg_prov As New DataGridView
        For Each dtg_ As DataGridView In _funciones.ObtenerControles(Of DataGridView)(gb_proveedores)
            dtg_prov = dtg_
            Exit For
        Next
        If dtg_prov.Rows.Count > 0 Then
            If bt.Tag = "0" Then
                bt.Text = "Desmarcar"
                bt.Tag = "1"
                _funciones.marcar_checkcolum(dtg_prov, "enviar", 1)
            ElseIf bt.Tag = "1" Then
                bt.Text = "Marcar"
                bt.Tag = "0"
                _funciones.marcar_checkcolum(dtg_prov, "enviar", 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows one button per maturity date of the note query when the box is checked, so
    ''' lista_vencimientos_incluidos can narrow the query to the chosen dates.
    ''' </summary>
    Private Sub ck_filtro_vencimiento_CheckedChanged(sender As Object, e As EventArgs) Handles ck_filtro_vencimiento.CheckedChanged
        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim ck As New CheckBox
        ck = sender
        Dim valor_inicial As Integer = -1
        Dim pt As Integer = 0
        For Each rb As RadioButton In _funciones.ObtenerControles(Of RadioButton)(tlp_pagare_transferencia)
            Dim rb_verif As New RadioButton
            rb_verif = rb
            If rb_verif.Checked = True Then
                pt = rb_verif.Tag
                Exit For
            End If
        Next
        If pt = 0 Then
            Dim tb_num_pagare_inicial As New TextBox
            For Each tb As Control In _funciones.ObtenerControles(Of TextBox)(tlp_valor_inicial)
                If tb.Name = "tb_n_pagare" Then
                    tb_num_pagare_inicial = tb
                End If
            Next

            valor_inicial = IIf(IsNumeric(tb_num_pagare_inicial.Text), tb_num_pagare_inicial.Text, -1)
            If valor_inicial = -1 Then
                MsgBox("Introduzca un número de pagaré inicial.")
                Exit Sub
            End If
        ElseIf pt > 0 Then
            Dim fecha_transferencia As New DateTimePicker
            For Each tp As Control In _funciones.ObtenerControles(Of DateTimePicker)(tlp_valor_inicial)
                If tp.Name = "dtp_fecha_trasferencia" Then
                    fecha_transferencia = tp
                End If
            Next
            valor_inicial = fecha_transferencia.Value.ToString("yyyy-MM-dd")
        End If

        ' Clearing the panel on every change discards earlier date selections.
        gb_filtro_vencimiento.Controls.Clear()
        If ck.Checked = True And Not valor_inicial = -1 Then
            gb_filtro_vencimiento.Visible = True
            Dim consulta_venc As String = consulta_vencimientos(valor_inicial)
            Dim tlp_vencimientos As New TableLayoutPanel
            tlp_vencimientos = filtrar_vencimientos(consulta_venc)
            gb_filtro_vencimiento.Controls.Add(tlp_vencimientos)

        Else
            gb_filtro_vencimiento.Visible = False
            ' Hides the filter box and leaves the checkbox unchecked.
            ck.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Lays out one button per maturity date, three per row, in a fixed-size table that fills the
    ''' filter box.
    ''' </summary>
    Public Function filtrar_vencimientos(consulta As String) As TableLayoutPanel

        Dim tlp_vencimientos As New TableLayoutPanel

        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim dt_vencimientos As New DataTable
        dt_vencimientos = _funciones.consulta_datatable(consulta)

        Dim vencimientos As Integer = dt_vencimientos.Rows.Count
        Dim columna As Integer = 0
        Dim fila As Integer = 0
        Dim filas_tabla As Integer
        ' Rows are the number of full or partial rows of three plus one spare. For example, 7
        ' dates give Truncate(2.33) + 2 = 4, and 6 dates give 2 + 1 = 3.
        If vencimientos Mod 3 <> 0 Then
            filas_tabla = Math.Truncate(vencimientos / 3) + 2
        Else
            filas_tabla = Math.Truncate(vencimientos / 3) + 1
        End If

        tlp_vencimientos.Name = "tlp_vencimientos"
        tlp_vencimientos.RowCount = filas_tabla
        ' FixedSize makes adding a control beyond RowCount by ColumnCount throw, so the row count
        ' above must cover every date.
        tlp_vencimientos.GrowStyle = TableLayoutPanelGrowStyle.FixedSize
        tlp_vencimientos.ColumnCount = 3
        tlp_vencimientos.AutoScroll = True
        tlp_vencimientos.VerticalScroll.Visible = True
        tlp_vencimientos.HorizontalScroll.Visible = False


        For i = 0 To tlp_vencimientos.RowCount - 1
            tlp_vencimientos.RowStyles.Add(New RowStyle(SizeType.Absolute, 35))
        Next
        For ii = 0 To tlp_vencimientos.ColumnCount - 1
            ' Each of the three columns takes a third of the filter box width at build time.
            tlp_vencimientos.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, gb_filtro_vencimiento.Width / tlp_vencimientos.ColumnCount))
        Next

        tlp_vencimientos.Dock = DockStyle.Fill

        ' The button for date k goes to column k Mod 3 and row k \ 3, and is named bt_column_row.
        ' Its text is the date, and lista_vencimientos_incluidos reads selection from its Tag.
        For Each ed_oelv In dt_vencimientos.Rows
            Dim bt_vencimiento As New Button
            bt_vencimiento = _funciones.crear_cuadro_herramienta(5, "bt_" & columna & "_" & fila, ed_oelv("FechaVencimiento"), 0, 1)
            AddHandler bt_vencimiento.MouseClick, AddressOf _funciones.seleccionar_boton
            tlp_vencimientos.Controls.Add(bt_vencimiento, columna, fila)
            If columna = 2 Then
                columna = 0
                fila += 1
            Else
                columna += 1
            End If
        Next

        Return tlp_vencimientos
    End Function
    ''' <summary>
    ''' Builds the maturity clause for the note queries from the date buttons whose Tag is 1, as
    ''' shown in the filter box.
    ''' </summary>
    Public Function lista_vencimientos_incluidos() As String
        Dim consulta As String = ""
        Dim tbl_vencimientos As New TableLayoutPanel
        Dim _funciones As New Funciones(_permisos, _auth_id)
        For Each tbl As TableLayoutPanel In _funciones.ObtenerControles(Of TableLayoutPanel)(gb_filtro_vencimiento)
            tbl_vencimientos = tbl
            Exit For
        Next
        Dim lista_vencimientos As New List(Of String)
        For Each bts_ven As Button In _funciones.ObtenerControles(Of Button)(gb_filtro_vencimiento)
            Dim bt_ven As New Button
            bt_ven = bts_ven
            If bt_ven.Tag = 1 Then
                Dim fecha_sql_limpio As String
                ' The button text is parsed back to a Date and written with a time part, so it
                ' compares as a full date-time literal against FechaVencimiento.
                Dim f_ven As Date = bt_ven.Text
                fecha_sql_limpio = f_ven.ToString("yyyy-MM-dd HH:mm:ss")
                lista_vencimientos.Add(fecha_sql_limpio)
            End If
        Next
        ' Each date is quoted and followed by ", ", and the last two characters are then cut. For
        ' two dates d1 and d2 this gives 'd1', 'd2'.
        If Not lista_vencimientos.Count = 0 Then
            For Each ven As String In lista_vencimientos
                consulta = consulta & "'" & ven & "', "
            Next
            consulta = consulta.Substring(0, consulta.Length - 2)
        End If

        Dim ck_filtrar_vencimiento As New CheckBox
        ' The first CheckBox in tlp_remesas_pagares is taken as the maturity-filter checkbox.
        For Each ck_filtro As CheckBox In _funciones.ObtenerControles(Of CheckBox)(tlp_remesas_pagares)
            ck_filtrar_vencimiento = ck_filtro
            Exit For
        Next
        ' With the box checked and at least one date selected, the clause is " AND
        ' FechaVencimiento IN (...) "; with none selected it is "".
        If ck_filtrar_vencimiento.Checked = True Then
            If Not consulta.Length = 0 Then
                consulta = " AND FechaVencimiento IN (" & consulta & ") "
            Else
                consulta = ""
            End If
        End If
        Return consulta
    End Function
    ''' <summary>
    ''' Replaces the input shown in tlp_valor_inicial with a label in row 0 and, in row 1, the
    ''' control other handlers look up by name: tb_n_pagare in mode 0 and dtp_fecha_trasferencia in
    ''' modes 1 and 2.
    ''' </summary>
    Private Sub seleccionar_pagare_transferencia(sender As Object, e As EventArgs)
        Dim _funciones As New Funciones(_permisos, _auth_id)
        Dim rb As New RadioButton
        rb = sender

        If rb.Checked = True Then
            ' The control count is read once. Positions already emptied return Nothing from
            ' GetControlFromPosition.
            For i = 0 To tlp_valor_inicial.Controls.Count - 1
                tlp_valor_inicial.Controls.Remove(tlp_valor_inicial.GetControlFromPosition(0, i))
            Next
            Dim lbl_n_pagare As New Label
            Dim tb_n_pagare_inicial As New TextBox
            Dim dtp_fecha_transferencia As New DateTimePicker
            If rb.Tag = 0 Then
                lbl_n_pagare = _funciones.crear_cuadro_herramienta(4, "lb_n_pagare", "Nº Pagaré Inicial", "1", 1)
                tb_n_pagare_inicial = _funciones.crear_cuadro_herramienta(2, "tb_n_pagare", "", "2", 1)
                tlp_valor_inicial.Controls.Add(lbl_n_pagare, 0, 0)
                tlp_valor_inicial.Controls.Add(tb_n_pagare_inicial, 0, 1)
            ElseIf rb.Tag = 1 Then

                ' Modes 1 and 2 create the same named date picker and differ only in their label
                ' text, so the other handlers treat both dates alike.
                lbl_n_pagare = _funciones.crear_cuadro_herramienta(4, "lb_", "Fecha de Transferencia", "0", 1)
                dtp_fecha_transferencia = _funciones.crear_cuadro_herramienta(3, "dtp_fecha_trasferencia", "Fecha de Transferencia", "0", 1)
                tlp_valor_inicial.Controls.Add(lbl_n_pagare, 0, 0)
                tlp_valor_inicial.Controls.Add(dtp_fecha_transferencia, 0, 1)
            ElseIf rb.Tag = 2 Then

                lbl_n_pagare = _funciones.crear_cuadro_herramienta(4, "lb_", "Fecha de Confirming", "0", 1)
                dtp_fecha_transferencia = _funciones.crear_cuadro_herramienta(3, "dtp_fecha_trasferencia", "Fecha de Confirming", "0", 1)
                tlp_valor_inicial.Controls.Add(lbl_n_pagare, 0, 0)
                tlp_valor_inicial.Controls.Add(dtp_fecha_transferencia, 0, 1)
            End If
        End If
    End Sub

End Class
