Public Class Matching_bills
    ''' <summary>
    ''' Passed together with _permisos to every Consultas, Funciones and Formatos_dtg object this
    ''' form creates. It is also written as the e_crear value of each row logged to
    ''' lanrato_matching_bills_updates_ejecutados, and copied onto the Email_compradores form.
    ''' </summary>
    Public _auth_id As String
    ''' <summary>
    ''' Filled from the constructor's String argument by implicit conversion, so text that is not a
    ''' whole number raises InvalidCastException in the constructor.
    ''' </summary>
    Public _id_acceso As Integer
    ''' <summary>
    ''' Permissions list handed unchanged to each helper object created by the handlers.
    ''' </summary>
    Public _permisos As ArrayList
    ''' <summary>
    ''' Public so a creator can hand a returned-invoice table to this form;
    ''' bt_devolver_factura_Click fills the field of the same name on the Email_compradores form it
    ''' opens.
    ''' </summary>
    Public dt_factura_devuelta As New DataTable
    ''' <summary>
    ''' cuenta_mail and pass take the values of the last row returned by datos_cuenta_mail(1) in
    ''' bt_devolver_factura_Click and are then copied to the Email_compradores form.
    ''' </summary>
    Public cuenta_mail As String
    Public pass As String
    ''' <summary>
    ''' Read by formato_dtg, which passes it to the Formatos_dtg constructor together with the
    ''' permissions and _auth_id.
    ''' </summary>
    Public id_cuenta_mail_solvirel As Integer

    ''' <summary>
    ''' Used when the caller has a session: stores the id, access id and permissions that every
    ''' handler later passes to the helper classes. InitializeComponent must run first so that
    ''' tlp_matching_bills exists before the Load handler adds the group boxes to it.
    ''' </summary>
    Public Sub New(ByVal _auth_id As String, ByVal id_acceso As String, ByVal permisos As ArrayList)

        ' La llamada es necesaria para el diseñador.
        InitializeComponent()

        ' Me. is needed because the parameter has the same name as the field; without it the
        ' parameter would be assigned to itself and the field would keep its default.
        Me._auth_id = _auth_id
        Me._id_acceso = id_acceso
        Me._permisos = permisos
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Designer constructor: _auth_id and _permisos stay Nothing and _id_acceso stays 0, and those
    ''' are the values the Load handler and every later handler pass to Consultas and Funciones.
    ''' </summary>
    Public Sub New()

        ' La llamada es necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Dim h As String
    ''' <summary>
    ''' dtg_pedidos_albaranes_sage_ sets dt_original, dt_filtrar and dt_copy to separate copies of
    ''' the loaded order and delivery table. The search filters query dt_filtrar, take the column
    ''' list and schema from dt_copy, and replace dt_copy with their result. When the search text is
    ''' empty they fall back to dt_original. Loading another supplier replaces all three.
    ''' </summary>
    Public dt_original As New DataTable
    Public dt_filtrar As New DataTable
    Public dt_copy As New DataTable
    ''' <summary>
    ''' Runs once when the form loads. It builds the supplier grid, which is filled once here, and
    ''' three panels whose controls are created by the llenar_ functions. The invoice grid and the
    ''' order grid do not exist until datos_proveedor is called. Each control gets a Name through
    ''' the Funciones helpers, and the handlers depend on those names to find it again.
    ''' </summary>
    Private Sub Matching_bills_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim mod_consultas As New Consultas(_permisos, _auth_id)
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        '####### GRUPO PRIVADO - PROV0EDORES ###### '
        '------------------------------------------------------------------'
        Dim gb_proveedores As New GroupBox
        gb_proveedores = mod_funciones.crear_gb("gb_proveedores", "Proveedores", "1")
        Dim dtg_proveedores As New DataGridView
        dtg_proveedores = mod_funciones.crear_dtg("dtg_proveedores")

        Dim dt_btn_proveedores As New DataTable
        ' Suppliers listed by consulta_proveedores_matching_bills; the grid's double-click handler
        ' reads the columns named CIF and Razón Social from these rows.
        dt_btn_proveedores = mod_consultas.consulta_datatable(1, mod_consultas.consulta_proveedores_matching_bills)

        ' The grid stays unbound until formato_dtg has attached its DataBindingComplete handler,
        ' so the row formatting also runs for the first binding made a few lines below. Case 1
        ' also wires the double-click that loads the supplier.
        dtg_proveedores.DataSource = Nothing
        formato_dtg(1, dtg_proveedores)

        Dim bs_btn_proveedores As New BindingSource
        bs_btn_proveedores.DataSource = dt_btn_proveedores
        dtg_proveedores.DataSource = bs_btn_proveedores


        gb_proveedores.Controls.Add(dtg_proveedores)

        ' Only the group's direct children are visited, so the font reaches the grid but no
        ' control nested deeper; the llenar_ functions repeat this loop for their own inner group
        ' boxes.
        For Each objcontrol As Control In gb_proveedores.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        '####### GRUPO PRIVADO - cuadro de mandos ###### '
        '------------------------------------------------------------------'
        Dim gb_funcional As New GroupBox
        gb_funcional = mod_funciones.crear_gb("gb_funcional", "Cuadro de mandos", "2")

        Dim tlp_funcional As New TableLayoutPanel
        ' The llenar_tlp_funcional placements use columns 0 to 9 and rows 0 to 2, in line with the
        ' 10 and 3 passed here. As the placements in every panel show, the second argument is the
        ' column count and the third the row count.
        tlp_funcional = mod_funciones.crear_tlp("tlp_funcional", 10, 3, "")

        gb_funcional.Controls.Add(tlp_funcional)

        ' Adds the filter inputs and the action buttons; its Boolean result is always True.
        llenar_tlp_funcional(tlp_funcional)
        For Each objcontrol As Control In gb_funcional.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        '####### GRUPO PRIVADO - facturas Lanrato ###### '
        '------------------------------------------------------------------'
        Dim gb_Facturas_lanrato As New GroupBox
        gb_Facturas_lanrato = mod_funciones.crear_gb("gb_Facturas_lanrato", "Facturas Lanrato", "3")

        Dim tlp_Facturas_lanrato As New TableLayoutPanel
        ' 10 by 10 grid: llenar_tlp_Facturas_lanrato puts the detail boxes in columns 7 to 9, and
        ' datos_proveedor later adds the invoice grid over columns 0 to 6 and all ten rows.
        tlp_Facturas_lanrato = mod_funciones.crear_tlp("tlp_Facturas_lanrato", 10, 10, "")

        gb_Facturas_lanrato.Controls.Add(tlp_Facturas_lanrato)

        llenar_tlp_Facturas_lanrato(tlp_Facturas_lanrato)
        For Each objcontrol As Control In gb_Facturas_lanrato.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        '####### GRUPO PRIVADO - pedidos y albaranes de sage sin casar ###### '
        '------------------------------------------------------------------'
        Dim gb_pedidos_albaranes_sage As New GroupBox
        gb_pedidos_albaranes_sage = mod_funciones.crear_gb("gb_pedidos_albaranes_sage", "Pedidos y Albaranes sin casar", "4")

        Dim tlp_pedidos_albaranes_sage As New TableLayoutPanel
        ' Same 10 by 10 arrangement: the search box, buttons and selection grids occupy columns 8
        ' and 9, and datos_proveedor places the order and delivery grid over columns 0 to 7.
        tlp_pedidos_albaranes_sage = mod_funciones.crear_tlp("tlp_pedidos_albaranes_sage", 10, 10, "")

        gb_pedidos_albaranes_sage.Controls.Add(tlp_pedidos_albaranes_sage)

        llenar_tlp_pedidos_albaranes_sage(tlp_pedidos_albaranes_sage)
        For Each objcontrol As Control In gb_pedidos_albaranes_sage.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        '############################
        Me.tlp_matching_bills.Controls.Add(gb_proveedores, 0, 1)
        ' Form layout: the supplier group fills rows 1 to 9 of columns 0 to 2, and the button
        ' panel runs along row 0 from column 2. From column 3, the invoice group takes rows 1 to 3
        ' and the order group rows 4 to 9. datos_proveedor, tb_buscar_pedidos_albaranes_sage_ and
        ' bt_limpiar_dtg_albaranes search for these groups by the names given to crear_gb above.
        Me.tlp_matching_bills.SetColumnSpan(gb_proveedores, 3)
        Me.tlp_matching_bills.SetRowSpan(gb_proveedores, 9)

        Me.tlp_matching_bills.Controls.Add(gb_funcional, 2, 0)
        Me.tlp_matching_bills.SetColumnSpan(gb_funcional, 10)
        Me.tlp_matching_bills.SetRowSpan(gb_funcional, 1)

        Me.tlp_matching_bills.Controls.Add(gb_Facturas_lanrato, 3, 1)
        Me.tlp_matching_bills.SetColumnSpan(gb_Facturas_lanrato, 9)
        Me.tlp_matching_bills.SetRowSpan(gb_Facturas_lanrato, 3)

        Me.tlp_matching_bills.Controls.Add(gb_pedidos_albaranes_sage, 3, 4)
        Me.tlp_matching_bills.SetColumnSpan(gb_pedidos_albaranes_sage, 9)
        Me.tlp_matching_bills.SetRowSpan(gb_pedidos_albaranes_sage, 6)

    End Sub

    ''' <summary>
    ''' Builds the filter and action strip: CIF and company-name boxes, a year selector with a
    ''' Desde/Sólo choice, the with/without delivery note choice and four buttons. datos_proveedor,
    ''' bt_añadir_pedidos_albaranes_sage_ and bt_matching read the year and order choices back by
    ''' name each time they run, so a change only affects the next load or match.
    ''' </summary>
    Public Function llenar_tlp_funcional(ByVal tlp As TableLayoutPanel) As Boolean

        Dim mod_funciones As New Funciones(_permisos, _auth_id)
        Dim respuesta As Boolean = True

        Dim lb_cif As New Label
        Dim tb_cif As New TextBox
        ' crear_cuadro_herramienta's result is assigned to typed variables, so its first argument
        ' has to yield the matching kind of control. Here 4 is used for every Label, 2 for
        ' TextBox, 10 for NumericUpDown, 11 for RadioButton and 5 for Button.
        lb_cif = mod_funciones.crear_cuadro_herramienta(4, "lb_cif", "Cif/Dni", "", 1)
        tb_cif = mod_funciones.crear_cuadro_herramienta(2, "tb_cif", "", "", 1)

        Dim lb_razon_social As New Label
        Dim tb_razon_social As New TextBox
        lb_razon_social = mod_funciones.crear_cuadro_herramienta(4, "lb_razon_social", "Razón Social", "", 1)
        tb_razon_social = mod_funciones.crear_cuadro_herramienta(2, "tb_razon_social", "", "", 1)


        Dim gb_ano As New GroupBox
        gb_ano = mod_funciones.crear_gb("gb_ano", "Filtrar por Año", "")
        Dim tlp_ano As New TableLayoutPanel
        tlp_ano = mod_funciones.crear_tlp("tlp_ano", 2, 2, "")
        Dim lb_ano As New Label
        Dim nud_ano As New NumericUpDown
        lb_ano = mod_funciones.crear_cuadro_herramienta(4, "lb_ano", "Año", "", 1)
        nud_ano = mod_funciones.crear_cuadro_herramienta(10, "nud_ano", "", "", 1)
        ' Minimum and Maximum come before Value because NumericUpDown rejects a Value outside its
        ' current range with ArgumentOutOfRangeException, and 2020 lies outside the default range
        ' of 0 to 100.
        nud_ano.Minimum = 2000
        nud_ano.Maximum = 2100
        nud_ano.Value = 2020

        Dim rb_desde As New RadioButton
        Dim rb_solo As New RadioButton
        ' The fourth argument is the value later read back as Tag. datos_proveedor treats Tag 0
        ' (Desde) as from this year on and any other Tag as this year only.
        rb_desde = mod_funciones.crear_cuadro_herramienta(11, "rb_desde", "Desde", "0", 1)
        rb_solo = mod_funciones.crear_cuadro_herramienta(11, "rb_solo", "Sólo", "1", 1)
        ' Both radio buttons sit in tlp_ano, so checking one clears the other. With Desde checked
        ' by default, FirstOrDefault in datos_proveedor always finds a checked button.
        rb_desde.Checked = True

        tlp_ano.Controls.Add(rb_desde, 0, 0)
        tlp_ano.Controls.Add(rb_solo, 1, 0)
        tlp_ano.Controls.Add(lb_ano, 0, 1)
        tlp_ano.Controls.Add(nud_ano, 1, 1)
        gb_ano.Controls.Add(tlp_ano)

        For Each objcontrol As Control In gb_ano.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next


        Dim gb_pedidos_albaran As New GroupBox
        gb_pedidos_albaran = mod_funciones.crear_gb("gb_pedidos_albaran", "Filtrar Pedidos", "")
        Dim tlp_pedidos_albaran As New TableLayoutPanel
        tlp_pedidos_albaran = mod_funciones.crear_tlp("tlp_pedidos_albaran", 1, 2, "")

        Dim rb_solo_con_albaran As New RadioButton
        Dim rb_todos As New RadioButton
        ' Tag 1 means only orders with a delivery note. It is passed to the order query, lets
        ' bt_añadir_pedidos_albaranes_sage_ fill the delivery grid, and makes bt_matching produce
        ' one statement per delivery note from configuration rows with filtro_ejecutar up to 1.
        ' Tag 0 limits those rows to filtro_ejecutar 0 or less and leaves the delivery grid
        ' untouched.
        rb_solo_con_albaran = mod_funciones.crear_cuadro_herramienta(11, "rb_solo_con_albaran", "Sólo Pedidos con Albarán", "1", 1)
        rb_todos = mod_funciones.crear_cuadro_herramienta(11, "rb_todos", "Pedidos sin Albarán", "0", 1)
        rb_solo_con_albaran.Checked = True

        tlp_pedidos_albaran.Controls.Add(rb_solo_con_albaran, 0, 0)
        tlp_pedidos_albaran.Controls.Add(rb_todos, 0, 1)
        gb_pedidos_albaran.Controls.Add(tlp_pedidos_albaran)

        For Each objcontrol As Control In gb_pedidos_albaran.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        Dim bt_ver_datos As New Button
        bt_ver_datos = mod_funciones.crear_cuadro_herramienta(5, "bt_ver_datos", "", "Muestras las facturas de Lanrato para confrontar con los pedidos y albaranes de Sage", 1)
        Dim ico_boton As String = "checkverde"
        ' ResourceManager.GetObject returns Nothing for an unknown name, which leaves the button
        ' without an image instead of failing; the same pattern sets every button icon in this
        ' class.
        bt_ver_datos.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_ver_datos.BackgroundImageLayout = ImageLayout.Zoom
        bt_ver_datos.TextImageRelation = TextImageRelation.ImageAboveText
        ' Loads the supplier whose CIF was typed in tb_cif, an alternative to double-clicking the
        ' supplier grid.
        AddHandler bt_ver_datos.Click, AddressOf llamar_datos_proveedor_desde_button

        Dim bt_cruzar_datos As New Button
        bt_cruzar_datos = mod_funciones.crear_cuadro_herramienta(5, "bt_cruzar_datos", "", "Ejecuta el cruce de datos entre sage y lanrato", 1)
        ico_boton = "enviar"
        bt_cruzar_datos.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_cruzar_datos.BackgroundImageLayout = ImageLayout.Zoom
        bt_cruzar_datos.TextImageRelation = TextImageRelation.ImageAboveText
        ' Runs the match for the invoice and the selections currently on screen.
        AddHandler bt_cruzar_datos.Click, AddressOf bt_matching

        Dim bt_cruzar_datos_excel As New Button
        bt_cruzar_datos_excel = mod_funciones.crear_cuadro_herramienta(5, "bt_cruzar_datos_excel", "", "Ejecuta el cruce de datos entre sage y lanrato desde un fichero excel", 1)
        ico_boton = "excel"
        bt_cruzar_datos_excel.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_cruzar_datos_excel.BackgroundImageLayout = ImageLayout.Zoom
        bt_cruzar_datos_excel.TextImageRelation = TextImageRelation.ImageAboveText
        bt_cruzar_datos_excel.Enabled = True
        ' Runs the same kind of match for each row of a chosen spreadsheet instead of the
        ' on-screen selection.
        AddHandler bt_cruzar_datos_excel.Click, AddressOf bt_matching_excel

        Dim bt_comprador_responsable As New Button
        bt_comprador_responsable = mod_funciones.crear_cuadro_herramienta(5, "bt_comprador_responsable", "", "Envía email a comprador para reclamar la correccion de una factura", 1)
        ico_boton = "editar"
        bt_comprador_responsable.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_comprador_responsable.BackgroundImageLayout = ImageLayout.Zoom
        bt_comprador_responsable.TextImageRelation = TextImageRelation.ImageAboveText
        bt_comprador_responsable.Enabled = True
        ' Opens the mail form for the single selected invoice row, with the selected order number
        ' when exactly one order row is selected.
        AddHandler bt_comprador_responsable.Click, AddressOf bt_devolver_factura_Click

        '-------------------------------''
        '---------- Controles ----------'
        tlp.Controls.Add(lb_cif, 0, 0)
        ' Columns 0 to 3 hold the company fields, column 4 the year box, 5 the order choice, 6 the
        ' mail button and 7 to 9 the three run buttons; the boxes, group boxes and buttons from
        ' column 4 on span all three rows.
        tlp.Controls.Add(tb_cif, 1, 0)
        tlp.SetColumnSpan(tb_cif, 2)
        tlp.Controls.Add(lb_razon_social, 0, 1)
        tlp.Controls.Add(tb_razon_social, 1, 1)
        tlp.SetColumnSpan(tb_razon_social, 3)

        tlp.Controls.Add(gb_ano, 4, 0)
        tlp.SetColumnSpan(gb_ano, 1)
        tlp.SetRowSpan(gb_ano, 3)

        tlp.Controls.Add(gb_pedidos_albaran, 5, 0)
        tlp.SetColumnSpan(gb_pedidos_albaran, 1)
        tlp.SetRowSpan(gb_pedidos_albaran, 3)

        tlp.Controls.Add(bt_ver_datos, 7, 0)
        tlp.SetRowSpan(bt_ver_datos, 3)
        tlp.Controls.Add(bt_cruzar_datos, 8, 0)
        tlp.SetRowSpan(bt_cruzar_datos, 3)
        tlp.Controls.Add(bt_cruzar_datos_excel, 9, 0)
        tlp.SetRowSpan(bt_cruzar_datos_excel, 3)

        tlp.Controls.Add(bt_comprador_responsable, 6, 0)
        tlp.SetRowSpan(bt_comprador_responsable, 3)

        Return respuesta
    End Function

    ''' <summary>
    ''' Builds the detail column of the invoice panel: invoice number, base amount, date, selected
    ''' order amount and the pending difference, plus three boxes that hold the document reference
    ''' and ids of the invoice picked in the grid. The boxes are disabled so that only code fills
    ''' them. The exceptions are the number box and the date picker, which the edit buttons enable
    ''' so bt_matching_manual can save them.
    ''' </summary>
    Public Function llenar_tlp_Facturas_lanrato(ByVal tlp As TableLayoutPanel) As Boolean

        Dim mod_funciones As New Funciones(_permisos, _auth_id)
        Dim respuesta As Boolean = True

        Dim lb_num_factura As New Label
        Dim tb_num_factura As New TextBox
        lb_num_factura = mod_funciones.crear_cuadro_herramienta(4, "lb_num_factura", "Num Factura", "", 1)
        tb_num_factura = mod_funciones.crear_cuadro_herramienta(2, "tb_num_factura", "", "", 1)
        ' Kept disabled while not being edited. bt_matching stops with a message if it finds this
        ' box enabled, and enable_tb_num_factura saves the box's text in Tag before enabling it.
        tb_num_factura.Enabled = False

        Dim tlp_modificar_num_factura As New TableLayoutPanel
        tlp_modificar_num_factura = mod_funciones.crear_tlp("tlp_modificar_num_factura", 2, 1, "")
        Dim bt_editar_num_fatura As New Button
        bt_editar_num_fatura = mod_funciones.crear_cuadro_herramienta(5, "bt_editar_num_fatura", "", "Activa el cuadro de texto para editar el número de factura", 1)
        Dim ico_boton As String = "editar"
        bt_editar_num_fatura.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_editar_num_fatura.BackgroundImageLayout = ImageLayout.Zoom
        bt_editar_num_fatura.TextImageRelation = TextImageRelation.ImageAboveText
        ' Toggles the box and stores the number shown at that moment, which bt_matching_manual
        ' treats as the old value to replace.
        AddHandler bt_editar_num_fatura.Click, AddressOf enable_tb_num_factura

        Dim bt_guardar_num_fatura As New Button
        bt_guardar_num_fatura = mod_funciones.crear_cuadro_herramienta(5, "bt_guardar_num_fatura", "", "Modifica el número y concepto de factura de la factura seleccionada", 1)
        ico_boton = "checkverde"
        bt_guardar_num_fatura.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_guardar_num_fatura.BackgroundImageLayout = ImageLayout.Zoom
        bt_guardar_num_fatura.TextImageRelation = TextImageRelation.ImageAboveText
        ' Both save buttons use bt_matching_manual; the number branch also rewrites the concept
        ' built from the company name.
        AddHandler bt_guardar_num_fatura.Click, AddressOf bt_matching_manual

        tlp_modificar_num_factura.Controls.Add(bt_editar_num_fatura, 0, 0)
        tlp_modificar_num_factura.Controls.Add(bt_guardar_num_fatura, 1, 0)

        Dim lb_base_imponible As New Label
        Dim tb_base_imponible As New TextBox
        lb_base_imponible = mod_funciones.crear_cuadro_herramienta(4, "lb_base_imponible", "Base Imponible Factura", "", 1)
        tb_base_imponible = mod_funciones.crear_cuadro_herramienta(2, "tb_base_imponible", "", "", 1)
        tb_base_imponible.Enabled = False
        ' The base amount and the selected order amount share this handler, so tb_Pendiente_casar
        ' is recomputed whenever either is written, for example when an invoice is picked or a
        ' delivery note is added.
        AddHandler tb_base_imponible.TextChanged, AddressOf importe_pendiente_de_casar

        Dim lb_imp_pedido_selecc As New Label
        Dim tb_imp_pedido_selecc As New TextBox
        lb_imp_pedido_selecc = mod_funciones.crear_cuadro_herramienta(4, "lb_imp_pedido_selecc", "Importe Pedido", "", 1)
        tb_imp_pedido_selecc = mod_funciones.crear_cuadro_herramienta(2, "tb_imp_pedido_selecc", "", "", 1)
        tb_imp_pedido_selecc.Enabled = False
        AddHandler tb_imp_pedido_selecc.TextChanged, AddressOf importe_pendiente_de_casar


        Dim lb_Pendiente_casar As New Label
        Dim tb_Pendiente_casar As New TextBox
        lb_Pendiente_casar = mod_funciones.crear_cuadro_herramienta(4, "lb_Pendiente_casar", "Pendiente de Casar", "", 1)
        tb_Pendiente_casar = mod_funciones.crear_cuadro_herramienta(2, "tb_Pendiente_casar", "", "", 1)
        ' Filled only by importe_pendiente_de_casar, with the base amount minus the selected order
        ' amount.
        tb_Pendiente_casar.Enabled = False


        Dim tb_documento As New TextBox
        Dim tb_id_doc As New TextBox
        Dim tb_id_general_index As New TextBox
        ' These three receive the invoice's Documento, ID_DOC and ID_GENERAL_INDEX in
        ' seleccionar_factura_lanrato. bt_matching uses them for template placeholders and the
        ' document path, and bt_matching_manual uses them for the number update.
        tb_documento = mod_funciones.crear_cuadro_herramienta(2, "tb_documento", "", "", 0)
        tb_id_doc = mod_funciones.crear_cuadro_herramienta(2, "tb_id_doc", "", "", 0)
        tb_id_general_index = mod_funciones.crear_cuadro_herramienta(2, "tb_id_general_index", "", "", 0)

        Dim lb_fecha_factura As New Label
        Dim dtp_fecha_factura As New DateTimePicker
        lb_fecha_factura = mod_funciones.crear_cuadro_herramienta(4, "lb_fecha_factura", "Fecha Factura", "", 1)
        ' The picker receives the invoice date on selection and is enabled only by its edit
        ' button.
        dtp_fecha_factura = mod_funciones.crear_cuadro_herramienta(3, "dtp_fecha_factura", "", "", 0)

        Dim tlp_modificar_fecha_factura As New TableLayoutPanel
        tlp_modificar_fecha_factura = mod_funciones.crear_tlp("tlp_modificar_fecha_factura", 2, 1, "")
        Dim bt_editar_fecha_fatura As New Button
        bt_editar_fecha_fatura = mod_funciones.crear_cuadro_herramienta(5, "bt_editar_fecha_fatura", "", "Activa el cuadro de fechas para editar la fecha de factura", 1)
        ico_boton = "editar"
        bt_editar_fecha_fatura.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_editar_fecha_fatura.BackgroundImageLayout = ImageLayout.Zoom
        bt_editar_fecha_fatura.TextImageRelation = TextImageRelation.ImageAboveText
        AddHandler bt_editar_fecha_fatura.Click, AddressOf enable_tb_fecha_factura

        Dim bt_guardar_fecha_fatura As New Button
        bt_guardar_fecha_fatura = mod_funciones.crear_cuadro_herramienta(5, "bt_guardar_fecha_fatura", "", "Modifica la fecha de factura de las facturas seleccionadas", 1)
        ico_boton = "checkverde"
        bt_guardar_fecha_fatura.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_guardar_fecha_fatura.BackgroundImageLayout = ImageLayout.Zoom
        bt_guardar_fecha_fatura.TextImageRelation = TextImageRelation.ImageAboveText
        AddHandler bt_guardar_fecha_fatura.Click, AddressOf bt_matching_manual


        tlp_modificar_fecha_factura.Controls.Add(bt_editar_fecha_fatura, 0, 0)
        tlp_modificar_fecha_factura.Controls.Add(bt_guardar_fecha_fatura, 1, 0)

        '-------------------------------''
        '---------- Controles ----------'
        tlp.Controls.Add(tb_documento, 7, 0)
        ' tb_documento and tb_id_doc take row 0 of columns 7 to 9, and tb_id_general_index sits in
        ' column 9 of row 2. The labelled rows below use column 7 for labels, 8 for values and 9
        ' for the edit/save pairs.
        tlp.Controls.Add(tb_id_general_index, 9, 2)
        tlp.Controls.Add(tb_id_doc, 8, 0)
        tlp.SetColumnSpan(tb_id_doc, 2)

        tlp.Controls.Add(lb_num_factura, 7, 1)
        tlp.Controls.Add(tb_num_factura, 8, 1)
        tlp.Controls.Add(tlp_modificar_num_factura, 9, 1)

        tlp.Controls.Add(lb_base_imponible, 7, 2)
        tlp.Controls.Add(tb_base_imponible, 8, 2)

        tlp.Controls.Add(lb_fecha_factura, 7, 3)
        tlp.Controls.Add(dtp_fecha_factura, 8, 3)
        tlp.Controls.Add(tlp_modificar_fecha_factura, 9, 3)

        tlp.Controls.Add(lb_imp_pedido_selecc, 7, 4)
        tlp.Controls.Add(tb_imp_pedido_selecc, 8, 4)

        tlp.Controls.Add(lb_Pendiente_casar, 7, 5)
        tlp.Controls.Add(tb_Pendiente_casar, 8, 5)


        Return respuesta
    End Function
    ''' <summary>
    ''' Builds the side column of the order panel: a numeric search box, add/remove/clear buttons,
    ''' the delivery notes chosen for matching, and the project and order boxes, each with a lock
    ''' button. Everything goes in columns 8 and 9 because datos_proveedor puts the order grid over
    ''' columns 0 to 7 of the same panel. bt_añadir_pedidos_albaranes_sage_ finds these controls by
    ''' searching under that grid's parent.
    ''' </summary>
    Public Function llenar_tlp_pedidos_albaranes_sage(ByVal tlp As TableLayoutPanel) As Boolean

        Dim mod_funciones As New Funciones(_permisos, _auth_id)
        Dim respuesta As Boolean = True

        Dim gb_buscar_pedidos_albaranes_sage_botones As New GroupBox
        gb_buscar_pedidos_albaranes_sage_botones = mod_funciones.crear_gb("gb_buscar_pedidos_albaranes_sage_botones", "Opciones", "")
        Dim tlp_buscar_pedidos_albaranes_sage_botones As New TableLayoutPanel
        tlp_buscar_pedidos_albaranes_sage_botones = mod_funciones.crear_tlp("tlp_buscar_pedidos_albaranes_sage_botones", 6, 1, "")

        Dim bt_añadir_linea As New Button
        ' Tag starts as "1" and is replaced by the row index each time an order row is
        ' double-clicked; bt_añadir_pedidos_albaranes_sage_ only goes on when the Tag parses to 0
        ' or more.
        bt_añadir_linea = mod_funciones.crear_cuadro_herramienta(5, "bt_añadir_linea", "", "1", 1)
        Dim ico_boton As String = "mas1"
        bt_añadir_linea.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_añadir_linea.BackgroundImageLayout = ImageLayout.Zoom
        bt_añadir_linea.TextImageRelation = TextImageRelation.ImageAboveText
        AddHandler bt_añadir_linea.Click, AddressOf bt_añadir_pedidos_albaranes_sage_

        Dim bt_quitar_linea As New Button
        ' Receives the same row-index Tag as the add button in seleccionar_pedidos_albaranes_sage.
        bt_quitar_linea = mod_funciones.crear_cuadro_herramienta(5, "bt_quitar_linea", "", "", 1)
        ico_boton = "menos1"
        bt_quitar_linea.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_quitar_linea.BackgroundImageLayout = ImageLayout.Zoom
        bt_quitar_linea.TextImageRelation = TextImageRelation.ImageAboveText

        Dim bt_vaciar_LAP_seleccionados As New Button
        bt_vaciar_LAP_seleccionados = mod_funciones.crear_cuadro_herramienta(5, "bt_vaciar_LAP_seleccionados", "", "0", 1)
        ico_boton = "cubo_basura"
        bt_vaciar_LAP_seleccionados.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_vaciar_LAP_seleccionados.BackgroundImageLayout = ImageLayout.Zoom
        bt_vaciar_LAP_seleccionados.TextImageRelation = TextImageRelation.ImageAboveText
        ' Empties both selection grids and the amount, project and order boxes, and restores the
        ' plain striping of the order grid.
        AddHandler bt_vaciar_LAP_seleccionados.Click, AddressOf bt_limpiar_dtg_albaranes

        tlp_buscar_pedidos_albaranes_sage_botones.Controls.Add(bt_añadir_linea, 0, 0)
        tlp_buscar_pedidos_albaranes_sage_botones.Controls.Add(bt_quitar_linea, 1, 0)
        tlp_buscar_pedidos_albaranes_sage_botones.Controls.Add(bt_vaciar_LAP_seleccionados, 2, 0)
        gb_buscar_pedidos_albaranes_sage_botones.Controls.Add(tlp_buscar_pedidos_albaranes_sage_botones)
        For Each objcontrol As Control In gb_buscar_pedidos_albaranes_sage_botones.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        Dim gb_buscar_pedidos_albaranes_sage As New GroupBox
        gb_buscar_pedidos_albaranes_sage = mod_funciones.crear_gb("gb_buscar_pedidos_albaranes_sage", "Busacar Pedido/Albarán", "")
        Dim tlp_buscar_pedidos_albaranes_sage As New TableLayoutPanel
        tlp_buscar_pedidos_albaranes_sage = mod_funciones.crear_tlp("tlp_buscar_pedidos_albaranes_sage", 2, 1, "")

        ' Removes the styles set up by crear_tlp so that the next loop leaves exactly one style
        ' per column.
        For i As Integer = 0 To tlp_buscar_pedidos_albaranes_sage.ColumnCount - 1
            tlp_buscar_pedidos_albaranes_sage.ColumnStyles.Clear()
        Next

        For i As Integer = 0 To tlp_buscar_pedidos_albaranes_sage.ColumnCount - 1
            If i = 0 Then
                ' Percent sizes are shared in proportion, so 0.8 and 0.2 give the search box four
                ' fifths of the width and the clear button one fifth.
                tlp_buscar_pedidos_albaranes_sage.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 0.8F))
            Else
                tlp_buscar_pedidos_albaranes_sage.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 0.2F))
            End If
        Next

        Dim tb_buscar_pedidos_albaranes_sage As New TextBox
        Dim bt_limpiar_buscar_pedidos_albaranes_sage As New Button
        tb_buscar_pedidos_albaranes_sage = mod_funciones.crear_cuadro_herramienta(2, "tb_buscar_pedidos_albaranes_sage", "", "", 1)
        bt_limpiar_buscar_pedidos_albaranes_sage = mod_funciones.crear_cuadro_herramienta(5, "bt_limpiar_buscar_pedidos_albaranes_sage", "", "", 1)
        ico_boton = "limpiar"
        bt_limpiar_buscar_pedidos_albaranes_sage.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_limpiar_buscar_pedidos_albaranes_sage.BackgroundImageLayout = ImageLayout.Zoom
        bt_limpiar_buscar_pedidos_albaranes_sage.TextImageRelation = TextImageRelation.ImageAboveText
        ' Every keystroke refilters the order grid through
        ' GetFiltroDatagrid_buscar_pedido_albaran.
        AddHandler tb_buscar_pedidos_albaranes_sage.TextChanged, AddressOf tb_buscar_pedidos_albaranes_sage_
        ' Clearing the box raises TextChanged with empty text, which makes the search handler bind
        ' the full dt_original copy again.
        AddHandler bt_limpiar_buscar_pedidos_albaranes_sage.Click, AddressOf limpiar_buscar_pedidos_albaranes_sage_


        tlp_buscar_pedidos_albaranes_sage.Controls.Add(tb_buscar_pedidos_albaranes_sage, 0, 0)
        tlp_buscar_pedidos_albaranes_sage.Controls.Add(bt_limpiar_buscar_pedidos_albaranes_sage, 1, 0)
        gb_buscar_pedidos_albaranes_sage.Controls.Add(tlp_buscar_pedidos_albaranes_sage)
        For Each objcontrol As Control In gb_buscar_pedidos_albaranes_sage.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        Dim gb_casar_proyecto As New GroupBox
        gb_casar_proyecto = mod_funciones.crear_gb("gb_casar_proyecto", "Asunto a Casar", "")
        Dim tlp_casar_proyecto As New TableLayoutPanel
        tlp_casar_proyecto = mod_funciones.crear_tlp("tlp_casar_proyecto", 4, 1, "")


        Dim tb_casar_proyecto As New TextBox
        tb_casar_proyecto = mod_funciones.crear_cuadro_herramienta(2, "tb_casar_proyecto", "", "", 0)
        Dim bt_bloquear_proyecto As New Button
        ' Tag 1 with the open padlock means unlocked. bloquear_desbloquear_pedido_asunto flips
        ' both Tag and icon, and while Tag is 0 the add button no longer overwrites
        ' tb_casar_proyecto.
        bt_bloquear_proyecto = mod_funciones.crear_cuadro_herramienta(5, "bt_bloquear_proyecto", "", "1", 1)
        ico_boton = "candado_abierto"
        bt_bloquear_proyecto.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_bloquear_proyecto.BackgroundImageLayout = ImageLayout.Zoom
        bt_bloquear_proyecto.TextImageRelation = TextImageRelation.ImageAboveText
        ' Both lock buttons share this handler; it only changes the button that raised the click.
        AddHandler bt_bloquear_proyecto.Click, AddressOf bloquear_desbloquear_pedido_asunto


        tlp_casar_proyecto.Controls.Add(tb_casar_proyecto, 0, 0)
        tlp_casar_proyecto.SetColumnSpan(tb_casar_proyecto, 2)
        tlp_casar_proyecto.Controls.Add(bt_bloquear_proyecto, 3, 0)
        gb_casar_proyecto.Controls.Add(tlp_casar_proyecto)

        For Each objcontrol As Control In gb_casar_proyecto.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        Dim gb_albaranes As New GroupBox
        gb_albaranes = mod_funciones.crear_gb("gb_albaranes", "Albaranes a casar", "")
        Dim dtg_albaranes As New DataGridView
        dtg_albaranes = mod_funciones.crear_dtg("dtg_albaranes")
        dtg_albaranes.DataSource = Nothing
        ' Case 4 only attaches the formatting handler. This grid has no double-click action and is
        ' filled from a DataTable built in bt_añadir_pedidos_albaranes_sage_.
        formato_dtg(4, dtg_albaranes)
        gb_albaranes.Controls.Add(dtg_albaranes)
        For Each objcontrol As Control In gb_albaranes.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        Dim gb_casar_pedido As New GroupBox
        gb_casar_pedido = mod_funciones.crear_gb("gb_casar_pedido", "Pedidos a Casar", "")
        Dim tlp_casar_pedido As New TableLayoutPanel
        ' Two columns and five rows: the order box and lock button sit in row 0, and the
        ' chosen-orders grid spans both columns in rows 1 to 4.
        tlp_casar_pedido = mod_funciones.crear_tlp("tlp_casar_pedido", 2, 5, "")

        For i As Integer = 0 To tlp_casar_pedido.ColumnCount - 1
            tlp_casar_pedido.ColumnStyles.Clear()
        Next

        For i As Integer = 0 To tlp_casar_pedido.ColumnCount - 1
            If i = 0 Then
                tlp_casar_pedido.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 0.8F))
            Else
                tlp_casar_pedido.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 0.2F))
            End If
        Next


        Dim tb_casar_pedido As New TextBox
        tb_casar_pedido = mod_funciones.crear_cuadro_herramienta(2, "tb_casar_pedido", "", "", 0)
        Dim bt_bloquear_pedido As New Button
        ' Same lock scheme as the project button: while its Tag is 0, added rows no longer change
        ' the chosen orders.
        bt_bloquear_pedido = mod_funciones.crear_cuadro_herramienta(5, "bt_bloquear_pedido", "", "1", 1)
        ico_boton = "candado_abierto"
        bt_bloquear_pedido.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        bt_bloquear_pedido.BackgroundImageLayout = ImageLayout.Zoom
        bt_bloquear_pedido.TextImageRelation = TextImageRelation.ImageAboveText
        AddHandler bt_bloquear_pedido.Click, AddressOf bloquear_desbloquear_pedido_asunto

        Dim dtg_casar_pedidos As New DataGridView
        dtg_casar_pedidos = mod_funciones.crear_dtg("dtg_casar_pedidos")
        dtg_casar_pedidos.DataSource = Nothing
        formato_dtg(4, dtg_casar_pedidos)

        tlp_casar_pedido.Controls.Add(tb_casar_pedido, 0, 0)
        tlp_casar_pedido.Controls.Add(bt_bloquear_pedido, 1, 0)
        tlp_casar_pedido.Controls.Add(dtg_casar_pedidos, 0, 1)
        tlp_casar_pedido.SetColumnSpan(dtg_casar_pedidos, 2)
        tlp_casar_pedido.SetRowSpan(dtg_casar_pedidos, 4)

        gb_casar_pedido.Controls.Add(tlp_casar_pedido)
        For Each objcontrol As Control In gb_casar_pedido.Controls
            objcontrol.Font = New Font("arial", 9, FontStyle.Regular)
        Next

        '-------------------------------''
        '---------- Controles ----------'
        tlp.Controls.Add(gb_buscar_pedidos_albaranes_sage, 8, 0)
        ' Side column: search in row 0, buttons in row 1, delivery notes in rows 2 to 5, project
        ' in row 6 and chosen orders in rows 7 to 9.
        tlp.SetColumnSpan(gb_buscar_pedidos_albaranes_sage, 2)

        tlp.Controls.Add(gb_buscar_pedidos_albaranes_sage_botones, 8, 1)
        tlp.SetColumnSpan(gb_buscar_pedidos_albaranes_sage_botones, 2)

        tlp.Controls.Add(gb_albaranes, 8, 2)
        tlp.SetColumnSpan(gb_albaranes, 2)
        tlp.SetRowSpan(gb_albaranes, 4)

        tlp.Controls.Add(gb_casar_proyecto, 8, 6)
        tlp.SetColumnSpan(gb_casar_proyecto, 2)
        tlp.Controls.Add(gb_casar_pedido, 8, 7)
        tlp.SetColumnSpan(gb_casar_pedido, 2)
        tlp.SetRowSpan(gb_casar_pedido, 3)

        Return respuesta
    End Function

    ''' <summary>
    ''' Prepares a grid before binding: displayed-cell column sizing, no new-row placeholder, and
    ''' the formatting and double-click handlers picked by id_. 1 is the supplier grid, 2 the
    ''' invoice grid, 3 the order and delivery grid and 4 the two selection grids; any other value
    ''' adds nothing more. A new Formatos_dtg is created per call, and because the handlers
    ''' reference its methods it lives as long as the grid does.
    ''' </summary>
    Public Sub formato_dtg(ByVal id_ As Integer, ByVal dtg As DataGridView)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_formatos_dtg As New Formatos_dtg(_permisos, _auth_id, id_cuenta_mail_solvirel)
        dtg.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        ' Without the placeholder row, Rows holds only data rows, which the loops in
        ' bt_añadir_pedidos_albaranes_sage_, bt_matching and bt_devolver_factura_Click rely on
        ' when they read every row's cells.
        dtg.AllowUserToAddRows = False

        Select Case id_
            Case 1
                AddHandler dtg.DataBindingComplete, AddressOf modelo_formatos_dtg.dgv_DataBindingComplete_solo_alternar_color_filas
                ' The lambdas pass the Object sender on to handlers whose parameter is typed
                ' DataGridView; the conversion happens when the lambda calls them.
                AddHandler dtg.CellDoubleClick, Sub(sender, e) llamar_datos_proveedor_desde_dtg(sender, e)
            Case 2
                AddHandler dtg.DataBindingComplete, AddressOf modelo_formatos_dtg.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.CellDoubleClick, Sub(sender, e) seleccionar_factura_lanrato(sender, e)
            Case 3
                AddHandler dtg.DataBindingComplete, AddressOf modelo_formatos_dtg.dgv_DataBindingComplete_solo_alternar_color_filas
                AddHandler dtg.DataBindingComplete, AddressOf modelo_formatos_dtg.dgv_DataBindingComplete_columnas_string
                AddHandler dtg.DataBindingComplete, AddressOf modelo_formatos_dtg.dgv_DataBindingComplete_marcar_proforma_matching
                ' Double-clicking an order row stores its index on the add and remove buttons; the
                ' three DataBindingComplete handlers above run in the order they were added.
                AddHandler dtg.CellDoubleClick, Sub(sender, e) seleccionar_pedidos_albaranes_sage(sender, e)
            Case 4
                AddHandler dtg.DataBindingComplete, AddressOf modelo_formatos_dtg.dgv_DataBindingComplete_albaranes_a_casar_sage
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' The grid Name "dtg_Facturas_lanrato" is what bt_matching_manual and bt_devolver_factura_Click
    ''' look up.
    ''' </summary>
    Public Function dtg_facturas_lanrato_(cif As String) As DataGridView
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_consultas As New Consultas(_permisos, _auth_id)
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        Dim dtg_Facturas_lanrato As New DataGridView
        dtg_Facturas_lanrato = mod_funciones.crear_dtg("dtg_Facturas_lanrato")

        Dim dt As New DataTable
        ' Invoices of the given CIF from consulta_facturas_lanrato_matching_bills.
        ' seleccionar_factura_lanrato reads the columns Numero Factura, Documento, Base Imponible,
        ' ID_DOC, ID_GENERAL_INDEX and Fecha Factura from them by name.
        dt = modelo_consultas.consulta_datatable(1, modelo_consultas.consulta_facturas_lanrato_matching_bills(cif))

        dtg_Facturas_lanrato.DataSource = Nothing
        ' Handlers are attached while the grid is unbound, so the first binding is already
        ' formatted.
        formato_dtg(2, dtg_Facturas_lanrato)

        Dim bs_btn_proveedores As New BindingSource
        bs_btn_proveedores.DataSource = dt
        dtg_Facturas_lanrato.DataSource = bs_btn_proveedores

        ' The grid is returned without a parent; datos_proveedor places it in
        ' tlp_Facturas_lanrato.
        Return dtg_Facturas_lanrato
    End Function

    ''' <summary>
    ''' Creates the order and delivery grid from
    ''' consulta_pedidos_y_albaranes_sin_casar_matching_bills and resets the three search tables to
    ''' the new data. filtro_año is a comparison fragment such as " &gt;= 2020" built by
    ''' datos_proveedor, and filtro is the 0 or 1 of the order choice.
    ''' </summary>
    Public Function dtg_pedidos_albaranes_sage_(filtro_año As String, cif As String, filtro As Integer) As DataGridView
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_consultas As New Consultas(_permisos, _auth_id)
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        Dim dtg_pedidos_albaranes_sage As New DataGridView
        dtg_pedidos_albaranes_sage = mod_funciones.crear_dtg("dtg_pedidos_albaranes_sage")

        Dim dt As New DataTable
        dt = modelo_consultas.consulta_datatable(1, modelo_consultas.consulta_pedidos_y_albaranes_sin_casar_matching_bills(filtro_año, cif, filtro))

        dtg_pedidos_albaranes_sage.DataSource = Nothing

        Dim bs_btn_proveedores As New BindingSource
        bs_btn_proveedores.DataSource = dt
        dtg_pedidos_albaranes_sage.DataSource = bs_btn_proveedores


        ' Here the grid is bound first and formatted afterwards. Case 3 adds the string-column and
        ' proforma handlers and the double-click that records the row index.
        formato_dtg(3, dtg_pedidos_albaranes_sage)

        ' Three independent copies, so the search can narrow dt_copy while dt_filtrar stays the
        ' full set it searches and dt_original the full set it restores.
        dt_copy = dt.Copy
        dt_filtrar = dt_copy.Copy
        dt_original = dt_copy.Copy

        Return dtg_pedidos_albaranes_sage
    End Function

    ''' <summary>
    ''' Double-click handler of the supplier grid: copies the row's CIF and company name into the
    ''' filter boxes and loads that supplier.
    ''' </summary>
    Private Sub llamar_datos_proveedor_desde_dtg(ByVal sender As DataGridView, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' A double-click on a column header has no row.
        If e.RowIndex < 0 Then Exit Sub
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        Dim dtg As New DataGridView
        dtg = sender
        ' Both values are assigned to String, so the supplier query must return columns with
        ' exactly these names.
        Dim cif As String = dtg.Rows(e.RowIndex).Cells("CIF").Value
        Dim razon_social As String = dtg.Rows(e.RowIndex).Cells("Razón Social").Value

        Dim tb_cif As New TextBox
        Dim tb_razon_social As New TextBox

        ' ObtenerControles walks the whole form. The loop has no Exit For, so every text box with
        ' a matching name is updated.
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_cif" Then
                tb_cif = objcontrol
                tb_cif.ResetText()
                tb_cif.Text = cif
            ElseIf objcontrol.Name = "tb_razon_social" Then
                tb_razon_social = objcontrol
                tb_razon_social.ResetText()
                tb_razon_social.Text = razon_social
            End If
        Next

        ' Uses the grid's CIF directly instead of reading tb_cif again.
        datos_proveedor(cif)
    End Sub

    ''' <summary>
    ''' Click handler of the view button: loads the supplier whose CIF is in tb_cif, without needing
    ''' the supplier grid.
    ''' </summary>
    Private Sub llamar_datos_proveedor_desde_button(ByVal sender As Object, ByVal e As System.EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)


        Dim bt As New Button
        bt = sender
        Dim tb_cif As New TextBox
        Dim tb_razon_social As New TextBox


        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_cif" Then
                tb_cif = objcontrol
            ElseIf objcontrol.Name = "tb_razon_social" Then
                tb_razon_social = objcontrol
            End If
        Next

        ' The CIF exactly as typed, surrounding spaces included; an empty box passes an empty
        ' string on to the queries.
        Dim cif As String = tb_cif.Text


        datos_proveedor(cif)
    End Sub

    ''' <summary>
    ''' Reloads everything for one supplier. It reads the year, the Desde/Sólo choice and the order
    ''' choice from the filter strip, then clears the detail boxes, the search box and the selection
    ''' grids. It removes the previous invoice and order grids and builds and places new ones. It
    ''' always returns True. When a name is not found by ObtenerControles, the variable keeps the
    ''' unattached control created with New.
    ''' </summary>
    Public Function datos_proveedor(ByVal cif As String) As Boolean

        Dim respuesta As Boolean = True

        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        Dim nud_ano As New NumericUpDown
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of NumericUpDown)(Me)
            If objcontrol.Name = "nud_ano" Then
                nud_ano = objcontrol
                Exit For
            End If
        Next
        ' NumericUpDown.Value is a Decimal; the 2000 to 2100 range set at build time keeps it a
        ' whole year.
        Dim ano As Integer = Convert.ToInt32(nud_ano.Value)

        Dim tlp_ano As New TableLayoutPanel
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
            If objcontrol.Name = "tlp_ano" Then
                tlp_ano = objcontrol
                Exit For
            End If
        Next

        Dim rb_selecc = tlp_ano.Controls.OfType(Of RadioButton)().FirstOrDefault(Function(r) r.Checked)
        ' Example with year 2020: Sólo (Tag 1) gives " = 2020" and Desde (Tag 0) gives " >= 2020";
        ' the fragment goes to the order query unchanged.
        Dim filtro_ano As String = " = " & ano
        If rb_selecc.Tag = 0 Then
            filtro_ano = " >= " & ano
        End If


        Dim tlp_pedidos_albaran As New TableLayoutPanel
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
            If objcontrol.Name = "tlp_pedidos_albaran" Then
                tlp_pedidos_albaran = objcontrol
                Exit For
            End If
        Next

        Dim rb_selecc_albaran = tlp_pedidos_albaran.Controls.OfType(Of RadioButton)().FirstOrDefault(Function(r) r.Checked)
        ' 1 for only orders with a delivery note, 0 for orders without one.
        Dim filtro_pedidos_albaran As Integer = CInt(rb_selecc_albaran.Tag)

        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of GroupBox)(Me)
            If objcontrol.Name = "gb_Facturas_lanrato" Then
                Dim gb_Facturas_lanrato As New GroupBox
                gb_Facturas_lanrato = objcontrol
                ' Resets every TextBox and ComboBox under the invoice group, which raises the
                ' TextChanged handlers of the base and order amount boxes.
                limpiar_gb(gb_Facturas_lanrato)
                Exit For
            End If
        Next
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of GroupBox)(Me)
            If objcontrol.Name = "gb_pedidos_albaranes_sage" Then
                Dim gb_pedidos_albaranes_sage As New GroupBox
                gb_pedidos_albaranes_sage = objcontrol
                limpiar_gb(gb_pedidos_albaranes_sage)
                ' Clears the search box and the project and order boxes inside this group, then
                ' unbinds the two selection grids.
                limpiar_dtg_albaranes(gb_pedidos_albaranes_sage)
                Exit For
            End If
        Next

        Dim tlp_Facturas_lanrato As New TableLayoutPanel
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
            If objcontrol.Name = "tlp_Facturas_lanrato" Then
                tlp_Facturas_lanrato = objcontrol
                Exit For
            End If
        Next
        ' Removes the invoice grid of the previous load; a removed grid is not reused.
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DataGridView)(tlp_Facturas_lanrato)
            Dim dtg As New DataGridView
            dtg = objcontrol
            tlp_Facturas_lanrato.Controls.Remove(dtg)
            dtg = Nothing
        Next

        Dim tlp_pedidos_albaranes_sage As New TableLayoutPanel
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
            If objcontrol.Name = "tlp_pedidos_albaranes_sage" Then
                tlp_pedidos_albaranes_sage = objcontrol
                Exit For
            End If
        Next
        ' Only the order grid is a direct child of this panel. If ObtenerControles also yields
        ' dtg_albaranes or dtg_casar_pedidos from the nested group boxes, Remove on this panel
        ' leaves them in place, because ControlCollection.Remove does nothing for a control that
        ' is not its child.
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DataGridView)(tlp_pedidos_albaranes_sage)
            Dim dtg As New DataGridView
            dtg = objcontrol
            tlp_pedidos_albaranes_sage.Controls.Remove(dtg)
            dtg = Nothing
        Next

        Dim dtg_Facturas_lanrato As New DataGridView
        dtg_Facturas_lanrato = dtg_facturas_lanrato_(cif)
        ' Added after the handler from formato_dtg(2), so a double-click first fills the detail
        ' boxes, then empties the selection grids, then clears the search box.
        AddHandler dtg_Facturas_lanrato.CellDoubleClick, AddressOf bt_limpiar_dtg_albaranes
        AddHandler dtg_Facturas_lanrato.CellDoubleClick, AddressOf limpiar_buscar_pedidos_albaranes_sage_2
        Dim dtg_pedidos_albaranes_sage As New DataGridView
        ' Built second, after the invoice grid; this call also replaces dt_original, dt_filtrar
        ' and dt_copy.
        dtg_pedidos_albaranes_sage = dtg_pedidos_albaranes_sage_(filtro_ano, cif, filtro_pedidos_albaran)

        tlp_Facturas_lanrato.Controls.Add(dtg_Facturas_lanrato, 0, 0)
        ' Columns 0–6 are left free by llenar_tlp_Facturas_lanrato, whose boxes take columns 7–9.
        tlp_Facturas_lanrato.SetColumnSpan(dtg_Facturas_lanrato, 7)
        tlp_Facturas_lanrato.SetRowSpan(dtg_Facturas_lanrato, 10)

        tlp_pedidos_albaranes_sage.Controls.Add(dtg_pedidos_albaranes_sage, 0, 0)
        ' Columns 8 and 9 stay free for the search and selection controls.
        tlp_pedidos_albaranes_sage.SetColumnSpan(dtg_pedidos_albaranes_sage, 8)
        tlp_pedidos_albaranes_sage.SetRowSpan(dtg_pedidos_albaranes_sage, 10)

        Return respuesta
    End Function

    ''' <summary>
    ''' Double-click handler of the invoice grid: copies the picked invoice into the detail boxes
    ''' and the date picker, then locks the number box and the picker again.
    ''' </summary>
    Private Sub seleccionar_factura_lanrato(ByVal sender As DataGridView, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' A double-click on a column header has no row.
        If e.RowIndex < 0 Then Exit Sub
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        Dim dtg As New DataGridView
        dtg = sender
        ' Every column read here must exist under this exact name in the invoice query; assigning
        ' a DBNull cell to these String variables raises InvalidCastException.
        Dim num_factura As String = dtg.Rows(e.RowIndex).Cells("Numero Factura").Value
        Dim doc As String = dtg.Rows(e.RowIndex).Cells("Documento").Value
        Dim bi As String = dtg.Rows(e.RowIndex).Cells("Base Imponible").Value
        Dim doc_id As String = dtg.Rows(e.RowIndex).Cells("ID_DOC").Value
        Dim id_ind_gen As String = dtg.Rows(e.RowIndex).Cells("ID_GENERAL_INDEX").Value
        Dim fecha_fact As String = dtg.Rows(e.RowIndex).Cells("Fecha Factura").Value

        Dim dtp_fecha_factura As New DateTimePicker

        Dim tb_num_factura As New TextBox
        Dim tb_base_imponible As New TextBox
        Dim tb_documento As New TextBox
        Dim tb_id_doc As New TextBox
        Dim tb_id_general_index As New TextBox
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_num_factura" Then
                tb_num_factura = objcontrol
                tb_num_factura.ResetText()
                tb_num_factura.Text = num_factura
                ' Disabling the box again drops any edit in progress. Tag is not touched, so
                ' bt_matching_manual still sees the number stored at the last press of the edit
                ' button.
                tb_num_factura.Enabled = False
            ElseIf objcontrol.Name = "tb_base_imponible" Then
                tb_base_imponible = objcontrol
                tb_base_imponible.ResetText()
                ' Writing this box raises importe_pendiente_de_casar, so the pending amount
                ' follows the new base.
                tb_base_imponible.Text = bi
            ElseIf objcontrol.Name = "tb_documento" Then
                tb_documento = objcontrol
                tb_documento.ResetText()
                tb_documento.Text = doc
            ElseIf objcontrol.Name = "tb_id_doc" Then
                tb_id_doc = objcontrol
                tb_id_doc.ResetText()
                tb_id_doc.Text = doc_id
            ElseIf objcontrol.Name = "tb_id_general_index" Then
                tb_id_general_index = objcontrol
                tb_id_general_index.ResetText()
                tb_id_general_index.Text = id_ind_gen
            End If
        Next

        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DateTimePicker)(Me)
            If objcontrol.Name = "dtp_fecha_factura" Then
                dtp_fecha_factura = objcontrol
                dtp_fecha_factura.ResetText()
                ' The date text is converted to DateTime with the current culture; a date outside
                ' the picker's MinDate and MaxDate raises an exception.
                dtp_fecha_factura.Value = fecha_fact
                dtp_fecha_factura.Enabled = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Double-click handler of the order grid: stores the clicked row index in the Tag of the add
    ''' and remove buttons, found anywhere under the grid's parent panel. The add handler uses that
    ''' Tag only as a gate and takes the row to add from the grid's selection.
    ''' </summary>
    Private Sub seleccionar_pedidos_albaranes_sage(ByVal sender As DataGridView, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        ' A double-click on a column header has no row.
        If e.RowIndex < 0 Then Exit Sub
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        Dim dtg As New DataGridView
        dtg = sender
        Dim indice_fila_selecc As Integer = e.RowIndex

        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of Button)(dtg.Parent)
            If objcontrol.Name = "bt_añadir_linea" Then
                Dim bt_mas_linea As Button
                bt_mas_linea = objcontrol
                bt_mas_linea.Tag = indice_fila_selecc
            ElseIf objcontrol.Name = "bt_quitar_linea" Then
                Dim bt_menos_linea As Button
                bt_menos_linea = objcontrol
                bt_menos_linea.Tag = indice_fila_selecc
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds the selected order row to the chosen sets. Unless locked, the project box takes the
    ''' row's CodigoProyecto and the order number is appended to dtg_casar_pedidos. When the order
    ''' choice is 1, the row's delivery note joins dtg_albaranes, the base amounts of all chosen
    ''' delivery notes are summed into tb_imp_pedido_selecc, and the row is tinted. Each grid is
    ''' rebuilt from a fresh DataTable holding its current rows plus the new one.
    ''' </summary>
    Private Sub bt_añadir_pedidos_albaranes_sage_(ByVal sender As Object, ByVal e As System.EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)
        Dim bt_mas_linea As New Button

        bt_mas_linea = sender

        ' Tag starts as "1" and later holds a row index, so this check passes from the start; the
        ' row added is the selected one found below, not the one in Tag.
        If Int32.Parse(bt_mas_linea.Tag) >= 0 Then

            Dim dtg_pedidos_albaranes_sage As New DataGridView
            ' The loop has no Exit For, so the last grid with this name on the form is used.
            For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DataGridView)(Me)
                If objcontrol.Name = "dtg_pedidos_albaranes_sage" Then
                    dtg_pedidos_albaranes_sage = objcontrol
                End If
            Next

            Dim indice_fila_selecc As Integer = -1
            ' Takes the first row marked Selected, in grid order; with no selection the index
            ' stays -1.
            For Each rowView As DataGridViewRow In dtg_pedidos_albaranes_sage.Rows
                If rowView.Selected Then
                    indice_fila_selecc = rowView.Index
                    Exit For
                End If
            Next

            Dim bloqueado_analitico As Boolean = False
            ' The lock buttons, boxes and selection grids are looked up under the order grid's
            ' parent, the panel in which llenar_tlp_pedidos_albaranes_sage nested them.
            For Each objcontrol As Control In mod_funciones.ObtenerControles(Of Button)(dtg_pedidos_albaranes_sage.Parent)
                If objcontrol.Name = "bt_bloquear_proyecto" Then
                    Dim bt_bloquear_proyecto As New Button
                    bt_bloquear_proyecto = objcontrol
                    ' Tag 0 means locked, matching bloquear_desbloquear_pedido_asunto, where 0
                    ' shows the closed padlock.
                    If bt_bloquear_proyecto.Tag = 0 Then
                        bloqueado_analitico = True
                    Else
                        bloqueado_analitico = False
                    End If
                End If
            Next
            Dim bloqueado_pedido As Boolean = False
            For Each objcontrol As Control In mod_funciones.ObtenerControles(Of Button)(dtg_pedidos_albaranes_sage.Parent)
                If objcontrol.Name = "bt_bloquear_pedido" Then
                    Dim bt_bloquear_pedido As New Button
                    bt_bloquear_pedido = objcontrol
                    If bt_bloquear_pedido.Tag = 0 Then
                        bloqueado_pedido = True
                    Else
                        bloqueado_pedido = False
                    End If
                End If
            Next


            Dim dtg_albaranes As New DataGridView
            For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DataGridView)(dtg_pedidos_albaranes_sage.Parent)
                If objcontrol.Name = "dtg_albaranes" Then
                    dtg_albaranes = objcontrol
                End If
            Next

            Dim dtg_proyecto As String = ""
            ' A DBNull project leaves the text empty, so an order without a project still blanks
            ' an unlocked project box.
            If Not IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("CodigoProyecto").Value) Then
                dtg_proyecto = dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("CodigoProyecto").Value
            End If
            Dim tb_casar_proyecto As TextBox
            Dim tb_casar_pedido As TextBox
            ' While the project is unlocked, each added row replaces the project text, so
            ' bt_matching uses the project of the most recently added row.
            If bloqueado_analitico = False Then
                For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(dtg_pedidos_albaranes_sage.Parent)
                    If objcontrol.Name = "tb_casar_proyecto" Then
                        tb_casar_proyecto = objcontrol
                        tb_casar_proyecto.ResetText()
                        tb_casar_proyecto.Text = dtg_proyecto

                    End If
                Next
            End If

            Dim tlp_pedidos_albaran As New TableLayoutPanel
            For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
                If objcontrol.Name = "tlp_pedidos_albaran" Then
                    tlp_pedidos_albaran = objcontrol
                    Exit For
                End If
            Next

            Dim rb_selecc_albaran = tlp_pedidos_albaran.Controls.OfType(Of RadioButton)().FirstOrDefault(Function(r) r.Checked)
            Dim filtro_pedidos_albaran As Integer = CInt(rb_selecc_albaran.Tag)

            If bloqueado_pedido = False Then

                Dim dtg_casar_pedidos As New DataGridView
                Dim str_pedido As String = ""
                For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DataGridView)(dtg_pedidos_albaranes_sage.Parent)
                    If objcontrol.Name = "dtg_casar_pedidos" Then
                        dtg_casar_pedidos = objcontrol


                        Dim dt_pedidos As New DataTable
                        ' A one-column table, rebuilt on every add from the rows already shown
                        ' plus the new order, then bound in place of the previous table.
                        dt_pedidos.Columns.Add("NumeroPedido")
                        Dim dtg_pedido As String = ""
                        If Not IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("NumeroPedido").Value) Then
                            dtg_pedido = dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("NumeroPedido").Value
                        End If

                        If dtg_casar_pedidos.RowCount > 0 Then
                            For Each Registro_pedido In dtg_casar_pedidos.Rows
                                dt_pedidos.Rows.Add(Registro_pedido.cells("NumeroPedido").value)
                            Next
                        End If

                        ''== comprobar que el pedido a añadiral datatable no esté repetido
                        If dt_pedidos.Select("NumeroPedido='" & escapar_sql(dtg_pedido) & "'").Length <> 1 Then
                            ' The current rows were copied in above, so Select finds 1 match when
                            ' the order is already chosen and 0 when it is new; only a new number
                            ' is added.
                            dt_pedidos.Rows.Add(dtg_pedido)

                            Dim BS_pedidos As New BindingSource
                            BS_pedidos.DataSource = dt_pedidos
                            dtg_casar_pedidos.DataSource = BS_pedidos
                            For Each rowView In dtg_casar_pedidos.Rows
                                ' Builds the text by prepending, so chosen orders A, B and C give
                                ' "A-", then "B-A-", then "C-B-A-".
                                str_pedido = rowView.cells("NumeroPedido").value & "-" & str_pedido
                            Next

                            For Each objcontrol2 As Control In mod_funciones.ObtenerControles(Of TextBox)(dtg_pedidos_albaranes_sage.Parent)
                                If objcontrol2.Name = "tb_casar_pedido" Then
                                    tb_casar_pedido = objcontrol2
                                    tb_casar_pedido.ResetText()
                                    ' Drops the trailing dash: "C-B-A-" becomes "C-B-A".
                                    tb_casar_pedido.Text = str_pedido.Substring(0, str_pedido.Length - 1)
                                End If
                            Next

                        End If
                    End If
                Next

            End If

            '-- Se compueba si hay filtro para insertar albaranes
            If filtro_pedidos_albaran <> 0 Then
                ' Columns are added without a type, so all six hold strings; the base amount is
                ' stored as text and parsed back when summed.
                Dim dt_albaranes As New DataTable
                dt_albaranes.Columns.Add("NumeroAlbaran")
                dt_albaranes.Columns.Add("orden")
                dt_albaranes.Columns.Add("Albaran_orden")
                dt_albaranes.Columns.Add("BaseImponible")
                dt_albaranes.Columns.Add("IdAlbaranPro")
                dt_albaranes.Columns.Add("EjercicioAlbaran")


                Dim dtg_albaran As String = ""
                Dim dtg_orden As String = ""
                Dim dtg_albaran_orden As String = ""
                Dim dtg_base_imponible As Decimal = 0
                Dim dtg_IdAlbaranPro As String = ""
                Dim dtg_EjercicioAlbaran As String = ""

                ' RowCount is 0 after limpiar_dtg_albaranes, so the first add after a clear starts
                ' from the new row alone.
                If dtg_albaranes.RowCount > 0 Then
                    For Each registro_albaran In dtg_albaranes.Rows
                        dt_albaranes.Rows.Add(registro_albaran.cells("NumeroAlbaran").value, registro_albaran.cells("orden").value, registro_albaran.cells("Albaran_orden").value, registro_albaran.cells("BaseImponible").value, registro_albaran.cells("IdAlbaranPro").value, registro_albaran.cells("EjercicioAlbaran").value)
                    Next
                End If

                If Not IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("NumeroAlbaran").Value) Then
                    dtg_albaran = dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("NumeroAlbaran").Value
                End If

                If Not IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("Orden").Value) Then
                    dtg_orden = dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("Orden").Value
                End If

                If Not (IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("NumeroAlbaran").Value) Or IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("Orden").Value)) Then
                    ' The duplicate key joins the delivery number and the line order; delivery
                    ' note 123 with Orden 2 gives "123_2". When either value is DBNull the key
                    ' stays empty, so only the first such row is accepted.
                    dtg_albaran_orden = dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("NumeroAlbaran").Value & "_" & dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("Orden").Value
                End If

                If Not IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("BaseImponible").Value) Then
                    ' CDec converts the cell with the current culture; the value is then stored as
                    ' text in the string column.
                    dtg_base_imponible = CDec(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("BaseImponible").Value)
                End If
                If Not IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("IdAlbaranPro").Value) Then
                    dtg_IdAlbaranPro = dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("IdAlbaranPro").Value
                End If
                If Not IsDBNull(dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("EjercicioAlbaran").Value) Then

                    dtg_EjercicioAlbaran = dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).Cells("EjercicioAlbaran").Value
                End If
                ''== comprobar que el albarán a añadir al datatable no esté repetido
                If dt_albaranes.Select("Albaran_orden='" & escapar_sql(dtg_albaran_orden) & "'").Length <> 1 Then
                    ' Same rebuild-and-rebind approach as the order table, keyed on Albaran_orden.
                    dt_albaranes.Rows.Add(dtg_albaran, dtg_orden, dtg_albaran_orden, dtg_base_imponible, dtg_IdAlbaranPro, dtg_EjercicioAlbaran)
                    Dim bs_albaranes As New BindingSource
                    bs_albaranes.DataSource = dt_albaranes
                    dtg_albaranes.DataSource = bs_albaranes

                    Dim sum_imp_dtg As Decimal = 0

                    For Each registro_albaranes In dtg_albaranes.Rows
                        ' Sums the base amount of every chosen delivery note, parsing the stored
                        ' text with the current culture; chosen amounts 100 and 20 give 120.
                        sum_imp_dtg = Decimal.Add(sum_imp_dtg, Decimal.Parse(registro_albaranes.cells("BaseImponible").value))
                    Next

                    For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(Me)
                        If objcontrol.Name = "tb_imp_pedido_selecc" Then
                            Dim tb_imp_pedido_selecc As TextBox
                            tb_imp_pedido_selecc = objcontrol
                            ' Writing the total raises importe_pendiente_de_casar, which sets the
                            ' pending amount to the invoice base minus this sum.
                            tb_imp_pedido_selecc.Text = sum_imp_dtg
                        End If
                    Next

                    ' Marks rows already added; bt_limpiar_dtg_albaranes restores the striping.
                    dtg_pedidos_albaranes_sage.Rows(indice_fila_selecc).DefaultCellStyle.BackColor = Color.PaleTurquoise
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Clear button of the search box. It searches only under the button's own parent panel, which
    ''' holds the box. Resetting the text raises the search handler with empty text, which restores
    ''' the full list.
    ''' </summary>
    Public Sub limpiar_buscar_pedidos_albaranes_sage_(ByVal sender As Object, ByVal e As System.EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)
        Dim bt As New Button
        bt = sender

        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(bt.Parent)
            If objcontrol.Name = "tb_buscar_pedidos_albaranes_sage" Then
                objcontrol.ResetText()
            End If
        Next

    End Sub
    ''' <summary>
    ''' Same reset for the invoice grid's double-click. There the sender is a grid, not the button,
    ''' so the box is looked up across the whole form.
    ''' </summary>
    Public Sub limpiar_buscar_pedidos_albaranes_sage_2(ByVal sender As Object, ByVal e As System.EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_buscar_pedidos_albaranes_sage" Then
                objcontrol.ResetText()
            End If
        Next

    End Sub
    ''' <summary>
    ''' TextChanged handler of the search box: binds the result of
    ''' GetFiltroDatagrid_buscar_pedido_albaran to a grid of the order group.
    ''' </summary>
    Private Sub tb_buscar_pedidos_albaranes_sage_(ByVal sender As Object, ByVal e As System.EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        Try
            Dim tb As New TextBox
            tb = sender
            Dim gb_pedidos_albaranes_sage As New GroupBox
            For Each objcontrol As Control In mod_funciones.ObtenerControles(Of GroupBox)(Me)
                If objcontrol.Name = "gb_pedidos_albaranes_sage" Then
                    gb_pedidos_albaranes_sage = objcontrol
                    Exit For
                End If
            Next


            Dim dtg As New DataGridView
            dtg = Nothing
            ' dtg ends as the last DataGridView that ObtenerControles returns for the group, so
            ' the order in which it lists the order grid and the two selection grids decides which
            ' one is rebound.
            For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DataGridView)(gb_pedidos_albaranes_sage)
                dtg = objcontrol
            Next
            If IsNothing(dtg) = True Then
                Exit Sub
            End If

            Dim dt As New DataTable
            dt = GetFiltroDatagrid_buscar_pedido_albaran(tb)

            Dim BS_dt As New BindingSource
            BS_dt.DataSource = dt
            dtg.DataSource = BS_dt
        Catch ex As Exception
            ' Filter errors end up here; for example, typing letters compares text with Int32
            ' columns, which DataTable.Select rejects with an EvaluateException.
            MsgBox("No se puede realizar la búsqueda por: " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets tb_Pendiente_casar to the invoice base amount minus the selected order amount; 1000 and
    ''' 750 give 250. An empty box counts as 0. Other text is parsed with the current culture, and
    ''' text that is not a number raises FormatException from this handler.
    ''' </summary>
    Public Sub importe_pendiente_de_casar(ByVal sender As Object, ByVal e As System.EventArgs)

        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)
        Dim tb_base_imponible As New TextBox
        Dim tb_imp_pedido_selecc As New TextBox
        Dim tb_Pendiente_casar As New TextBox

        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_base_imponible" Then
                tb_base_imponible = objcontrol
            ElseIf objcontrol.Name = "tb_imp_pedido_selecc" Then
                tb_imp_pedido_selecc = objcontrol
            ElseIf objcontrol.Name = "tb_Pendiente_casar" Then
                tb_Pendiente_casar = objcontrol
            End If
        Next

        ' IIf yields the Integer 0 for an empty box, which reaches Decimal.Parse as the text "0".
        Dim tb_base_imponible_importe As Decimal = Decimal.Parse(IIf(tb_base_imponible.TextLength = 0, 0, tb_base_imponible.Text))
        Dim tb_imp_pedido_selecc_importe As Decimal = Decimal.Parse(IIf(tb_imp_pedido_selecc.TextLength = 0, 0, tb_imp_pedido_selecc.Text))

        tb_Pendiente_casar.Text = Decimal.Subtract(tb_base_imponible_importe, tb_imp_pedido_selecc_importe)

    End Sub

    ''' <summary>
    ''' Click handler of both padlock buttons: Tag 0 (closed) becomes 1 (open), and any other Tag
    ''' becomes 0 (closed).
    ''' </summary>
    Public Sub bloquear_desbloquear_pedido_asunto(ByVal sender As Object, ByVal e As System.EventArgs)

        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim boton As New Button
        boton = sender

        ' The starting Tag is the string "1", which the late-bound comparison treats as the number
        ' 1, so the first click locks.
        If boton.Tag = 0 Then

            boton.Tag = 1
            Dim ico_boton As String = "candado_abierto"
            boton.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        Else
            boton.Tag = 0
            Dim ico_boton As String = "candado_cerrado"
            boton.BackgroundImage = My.Resources.ResourceManager.GetObject(ico_boton)
        End If
    End Sub

    ''' <summary>
    ''' Word search over the text columns of the loaded order table: each space-separated word must
    ''' occur in at least one String column. For example, "abc 12" with String columns A and B gives
    ''' "(A like '%abc%' or B like '%abc%')and (A like '%12%' or B like '%12%')". The full
    ''' dt_filtrar is always searched, and the result replaces dt_copy.
    ''' </summary>
    Public Function GetFiltroDatagrid(ByVal tb As TextBox) As DataTable

        Dim dt_filtrado As New DataTable
        dt_filtrado = dt_copy.Copy
        ' Splitting on single spaces keeps empty words, so two spaces in a row produce a '%%'
        ' term, which matches any non-null text.
        Dim count_palabras As Integer = tb.Text.ToString.Split(New Char() {" "c}).Count
        Dim filtro As String = ""
        Dim filtro1 As String = ""

        Dim str_palabra As String
        Dim nombre_col As String

        For i As Integer = 0 To count_palabras - 1

            str_palabra = tb.Text.ToString.Split(New Char() {" "c})(i)

            If i = 0 Then

                Dim contador_filtro1 As Integer = 0
                For Each column As DataColumn In dt_filtrado.Columns
                    nombre_col = column.ColumnName


                    ' Only String columns take part, so values held in numeric columns are not
                    ' searched by this function.
                    If column.DataType = Type.GetType("System.String") Then
                        If contador_filtro1 = 0 Then
                            filtro1 = nombre_col + " like '%" + escapar_filtro_like(str_palabra) + "%'"
                        Else
                            filtro1 = filtro1 + " or " + nombre_col + " like '%" + escapar_filtro_like(str_palabra) + "%'"
                        End If
                        contador_filtro1 = contador_filtro1 + 1

                    End If

                Next

                filtro = "(" + filtro1 + ")"
            Else

                Dim contador_filtro2 As Integer = 0
                For Each column As DataColumn In dt_filtrado.Columns
                    nombre_col = column.ColumnName


                    If column.DataType = Type.GetType("System.String") Then
                        If contador_filtro2 = 0 Then
                            filtro1 = nombre_col + " like '%" + escapar_filtro_like(str_palabra) + "%'"
                        Else
                            filtro1 = filtro1 + " or " + nombre_col + " like '%" + escapar_filtro_like(str_palabra) + "%'"
                        End If
                        contador_filtro2 = contador_filtro2 + 1

                    End If

                Next

                filtro = filtro + "and (" + filtro1 + ")"

            End If

        Next

        Dim dt_result As DataTable = dt_copy.Clone
        ' Rows are sorted by nombre_col, which after the loops holds the name of the table's last
        ' column.
        Dim dr_mdf() As DataRow = dt_filtrar.Select(filtro, nombre_col)

        For Each filtro_ In dr_mdf
            dt_result.ImportRow(filtro_)
        Next


        ' Empty text returns an untouched dt_original copy instead of the filtered result.
        If tb.Text = "" Then
            dt_copy = dt_original.Copy
        Else
            dt_copy = dt_result.Copy
        End If

        Return dt_copy

    End Function


    ''' <summary>
    ''' Exact-value search used by the order grid's search box: each space-separated word must equal
    ''' the value of at least one Int32 column. For example, "123 7" with Int32 columns A and B
    ''' gives "(A = '123' or B = '123')and (A = '7' or B = '7')". Empty text returns dt_original at
    ''' once. Each keystroke searches the full dt_filtrar, so deleting a word widens the result
    ''' again.
    ''' </summary>
    Public Function GetFiltroDatagrid_buscar_pedido_albaran(ByVal tb As TextBox) As DataTable

        Dim dt_filtrado As New DataTable
        dt_filtrado = dt_copy.Copy
        Dim count_palabras As Integer = tb.Text.ToString.Split(New Char() {" "c}).Count
        Dim filtro As String = ""
        Dim filtro1 As String = ""

        Dim str_palabra As String
        Dim nombre_col As String

        If tb.Text = "" Then
            dt_copy = dt_original.Copy
            Return dt_copy
        End If

        For i As Integer = 0 To count_palabras - 1

            str_palabra = tb.Text.ToString.Split(New Char() {" "c})(i)

            If i = 0 Then

                Dim contador_filtro1 As Integer = 0
                For Each column As DataColumn In dt_filtrado.Columns
                    nombre_col = column.ColumnName


                    ' Only Int32 columns are compared, so text columns are not searched; a word
                    ' that is not a number makes Select fail, and the caller reports the error.
                    If column.DataType = Type.GetType("System.Int32") Then
                        If contador_filtro1 = 0 Then
                            filtro1 = nombre_col + " = '" + escapar_sql(str_palabra) + "'"
                        Else
                            filtro1 = filtro1 + " or " + nombre_col + " = '" + escapar_sql(str_palabra) + "'"
                        End If
                        contador_filtro1 = contador_filtro1 + 1

                    End If

                Next

                filtro = "(" + filtro1 + ")"
            Else

                Dim contador_filtro2 As Integer = 0
                For Each column As DataColumn In dt_filtrado.Columns
                    nombre_col = column.ColumnName


                    If column.DataType = Type.GetType("System.Int32") Then
                        If contador_filtro2 = 0 Then
                            filtro1 = nombre_col + " = '" + escapar_sql(str_palabra) + "'"
                        Else
                            filtro1 = filtro1 + " or " + nombre_col + " = '" + escapar_sql(str_palabra) + "'"
                        End If
                        contador_filtro2 = contador_filtro2 + 1

                    End If

                Next

                filtro = filtro + "and (" + filtro1 + ")"

            End If

        Next

        Dim dt_result As DataTable = dt_copy.Clone
        Dim dr_mdf() As DataRow = dt_filtrar.Select(filtro)

        For Each filtro_ In dr_mdf
            dt_result.ImportRow(filtro_)
        Next


        If tb.Text = "" Then
            dt_copy = dt_original.Copy
        Else
            dt_copy = dt_result.Copy
        End If

        Return dt_copy
    End Function

    ''' <summary>
    ''' Resets every TextBox and ComboBox found under the group and returns False only when the
    ''' group has no child controls. Resetting a text box raises its TextChanged handlers.
    ''' </summary>
    Public Function limpiar_gb(ByVal gb As GroupBox) As Boolean
        Dim respuesta As Boolean = False
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        If gb.Controls.Count > 0 Then
            For Each cajas As TextBox In mod_funciones.ObtenerControles(Of TextBox)(gb)
                Dim caja_de_texto As New TextBox
                caja_de_texto = cajas
                caja_de_texto.ResetText()
            Next

            For Each combos As ComboBox In mod_funciones.ObtenerControles(Of ComboBox)(gb)
                Dim cb_ As New ComboBox
                cb_ = combos
                cb_.ResetText()
            Next
            respuesta = True
        End If

        Return respuesta
    End Function
    ''' <summary>
    ''' Unbinds dtg_albaranes and dtg_casar_pedidos under the group, so their RowCount becomes 0 and
    ''' the next add starts new tables.
    ''' </summary>
    Public Function limpiar_dtg_albaranes(ByVal gb As GroupBox) As Boolean
        Dim respuesta As Boolean = False
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)

        If gb.Controls.Count > 0 Then
            For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DataGridView)(gb)
                If objcontrol.Name = "dtg_albaranes" Or objcontrol.Name = "dtg_casar_pedidos" Then
                    Dim dtg As New DataGridView
                    dtg = objcontrol
                    dtg.DataSource = Nothing
                End If
            Next
            respuesta = True
        End If

        Return respuesta
    End Function
    ''' <summary>
    ''' Empties the chosen delivery notes and orders, blanks the amount, project and order boxes,
    ''' and restripes the order grid to remove the PaleTurquoise marks. It handles both the clear
    ''' button and a double-click on the invoice grid, so picking another invoice starts the
    ''' selection afresh.
    ''' </summary>
    Private Sub bt_limpiar_dtg_albaranes(sender As Object, e As EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim mod_funciones As New Funciones(_permisos, _auth_id)
        Dim gb_pedidos_albaranes_sage As New GroupBox
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of GroupBox)(Me)
            If objcontrol.Name = "gb_pedidos_albaranes_sage" Then
                gb_pedidos_albaranes_sage = objcontrol
            End If
        Next
        limpiar_dtg_albaranes(gb_pedidos_albaranes_sage)

        Dim dtg_pedidos_albaranes_sage As New DataGridView
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of DataGridView)(gb_pedidos_albaranes_sage)
            If objcontrol.Name = "dtg_pedidos_albaranes_sage" Then
                dtg_pedidos_albaranes_sage = objcontrol
            End If
        Next

        Dim tb_imp_pedido_selecc As New TextBox
        Dim tb_casar_proyecto As New TextBox
        Dim tb_casar_pedido As New TextBox
        For Each objcontrol As Control In mod_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_imp_pedido_selecc" Then
                tb_imp_pedido_selecc = objcontrol
                tb_imp_pedido_selecc.ResetText()
            ElseIf objcontrol.Name = "tb_casar_proyecto" Then
                tb_casar_proyecto = objcontrol
                tb_casar_proyecto.ResetText()
            ElseIf objcontrol.Name = "tb_casar_pedido" Then
                tb_casar_pedido = objcontrol
                tb_casar_pedido.ResetText()
            End If
        Next

        Try
            dtg_pedidos_albaranes_sage.CellBorderStyle = DataGridViewCellBorderStyle.Raised
            dtg_pedidos_albaranes_sage.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            For Each Registro As DataGridViewRow In dtg_pedidos_albaranes_sage.Rows
                ' Stripes by the last digit of the row index: row 12 ends in 2 and turns
                ' LightGray, while row 7 ends in 7 and turns WhiteSmoke.
                If "0,2,4,6,8".Contains(Registro.Index.ToString.Substring(Registro.Index.ToString.Length - 1, 1)) Then
                    Registro.DefaultCellStyle.BackColor = Color.LightGray
                Else
                    Registro.DefaultCellStyle.BackColor = Color.WhiteSmoke
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Doubles single quotes for use inside a quoted SQL or DataTable.Select literal, so O'Neil
    ''' becomes O''Neil. Nothing is returned as Nothing, and String.Replace with a Nothing
    ''' replacement removes the placeholder from the template.
    ''' </summary>
    Private Function escapar_sql(ByVal valor As String) As String
        If valor Is Nothing Then
            Return valor
        End If
        Return valor.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Escapes a word for a DataTable LIKE pattern: *, %, [ and ] are wrapped in brackets so they
    ''' match themselves, and single quotes are doubled; 50%'s becomes 50[%]''s.
    ''' </summary>
    Private Function escapar_filtro_like(ByVal valor As String) As String
        If valor Is Nothing Then
            Return valor
        End If
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In valor
            Select Case c
                Case "*"c, "%"c, "["c, "]"c
                    sb.Append("[").Append(c).Append("]")
                Case "'"c
                    sb.Append("''")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Runs the match for the loaded invoice. SQL templates from
    ''' lanrato_matching_bills_configuracion run first, then the document edits, then one summary
    ''' message.
    ''' </summary>
    Private Sub bt_matching(sender As Object, e As EventArgs)

        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_consultas As New Consultas(_permisos, _auth_id)
        Dim modelo_funciones As New Funciones(_permisos, _auth_id)

        '-- mostrar mensaje de casado en caso de éxito o fracaso
        Dim cadena_respuesta As String

        Dim num_factura_lanrato As New TextBox
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_num_factura" Then
                num_factura_lanrato = objcontrol
                Exit For
            End If
        Next
        ' Matching is refused while the number box is editable, so a number still being edited
        ' never reaches the templates.
        If num_factura_lanrato.Enabled = True Then
            MsgBox("El cuadro de texto de número de factura no puede estar en modo editable")
            Exit Sub
        End If

        Dim tlp_pedidos_albaran As New TableLayoutPanel
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
            If objcontrol.Name = "tlp_pedidos_albaran" Then
                tlp_pedidos_albaran = objcontrol
                Exit For
            End If
        Next

        ' The order choice decides which configuration rows run and whether one statement is
        ' produced per delivery note.
        Dim rb_selecc_albaran = tlp_pedidos_albaran.Controls.OfType(Of RadioButton)().FirstOrDefault(Function(r) r.Checked)
        Dim filtro_pedidos_albaran As Integer = CInt(rb_selecc_albaran.Tag)

        Dim id_doc_texto As String = Nothing
        Dim documento_texto As String = Nothing
        Dim num_factura_texto As String = Nothing
        Dim id_general_index_texto As String = Nothing
        Dim casar_proyecto_texto As String = Nothing
        Dim casar_pedido_texto As String = Nothing
        ' Snapshot of the detail and selection boxes. A box that is not found leaves its value
        ' Nothing, and escapar_sql passes Nothing on to Replace, which then deletes that
        ' placeholder.
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_id_doc" Then
                id_doc_texto = objcontrol.Text
            ElseIf objcontrol.Name = "tb_documento" Then
                documento_texto = objcontrol.Text
            ElseIf objcontrol.Name = "tb_num_factura" Then
                num_factura_lanrato = objcontrol
                num_factura_texto = num_factura_lanrato.Text
            ElseIf objcontrol.Name = "tb_id_general_index" Then
                id_general_index_texto = objcontrol.Text
            ElseIf objcontrol.Name = "tb_casar_proyecto" Then
                casar_proyecto_texto = objcontrol.Text
            ElseIf objcontrol.Name = "tb_casar_pedido" Then
                casar_pedido_texto = objcontrol.Text
            End If
        Next
        '----------------------------------------'


        Dim dtg_albaranes As New DataGridView
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of DataGridView)(Me)
            If objcontrol.Name = "dtg_albaranes" Then
                dtg_albaranes = objcontrol
            End If
        Next

        Dim lista_dtg_albaranes As List(Of String) = New List(Of String)()

        For Each row As Object In dtg_albaranes.Rows
            ' IdAlbaranPro values are upper-cased before they replace @IdAlbaranPro, so ab12
            ' becomes AB12.
            lista_dtg_albaranes.Add(row.Cells("IdAlbaranPro").Value.ToString.ToUpper)
        Next


        Dim lista_replace As List(Of String) = New List(Of String)()
        Dim dt_2 As New DataTable
        ' Configuration rows that have SQL text and a filtro_ejecutar no greater than the order
        ' choice: choice 1 selects rows marked 0 and 1, choice 0 only rows marked 0 or below.
        dt_2 = modelo_consultas.consulta_datatable(1, "SELECT m.consulta_sql FROM lanrato_matching_bills_configuracion as m WHERE m.filtro_ejecutar <= " & filtro_pedidos_albaran & " AND m.consulta_sql IS NOT NULL")
        '-- recorrer la consulta que se va a ejecutar y comprobar si hay alguna referencia de albarán. Si se encuentra, se genera una nueva consulta por cada albarán encontrado
        For Each row As Object In dt_2.Rows
            Dim consulta_replace As String

            ' With choice 1, each template yields one statement per chosen delivery note: 2
            ' templates and 3 delivery notes give 6 statements, and an empty delivery grid gives
            ' none.
            If filtro_pedidos_albaran = 1 Then
                For Each albaran In lista_dtg_albaranes
                    consulta_replace = row("consulta_sql").ToString.Replace("@documento", escapar_sql(documento_texto)).Replace("@IdAlbaranPro", escapar_sql(albaran)).Replace("@num_factura", escapar_sql(num_factura_texto)).Replace("@casar_proyecto", escapar_sql(casar_proyecto_texto)).Replace("@casar_pedido", escapar_sql(casar_pedido_texto)).Replace("@id_general_index", escapar_sql(id_general_index_texto))
                    lista_replace.Add(consulta_replace)
                Next
            Else
                ' With choice 0, @IdAlbaranPro is not replaced, so a template containing it keeps
                ' that text.
                consulta_replace = row("consulta_sql").ToString.Replace("@documento", escapar_sql(documento_texto)).Replace("@num_factura", escapar_sql(num_factura_texto)).Replace("@casar_proyecto", escapar_sql(casar_proyecto_texto)).Replace("@casar_pedido", escapar_sql(casar_pedido_texto)).Replace("@id_general_index", escapar_sql(id_general_index_texto))
                lista_replace.Add(consulta_replace)
            End If

        Next


        '-- cargar las consultas a ejecutar y guardar la respuesta en la base de datos
        cadena_respuesta = ""
        For Each consulta In lista_replace
            ' A return of 0 is recorded as an error; every statement is attempted, whatever the
            ' earlier ones returned.
            Dim respuesta_query As Integer = modelo_consultas.ejecutar_update_sage(consulta)
            Dim dt_ As New DataTable
            dt_.Columns.Add("resultado")
            dt_.Columns.Add("sql_")
            dt_.Columns.Add("e_crear")
            dt_.Columns.Add("f_crear")

            ' Each statement is logged on its own with its result, the SQL with single quotes
            ' turned into double quotes, _auth_id and the current time.
            dt_.Rows.Add(IIf(respuesta_query = 0, "error", "correcto"), consulta.Replace("'", """"), _auth_id, Now())


            modelo_consultas.insert_tabla(dt_, "lanrato_matching_bills_updates_ejecutados")
            If respuesta_query = 0 Then
                ' Only failures are collected, newest first, for example "error_<sql2> -
                ' error_<sql1> - ".
                cadena_respuesta = IIf(respuesta_query = 0, "error", "correcto") & "_" & consulta.ToString & " - " & cadena_respuesta
            End If
        Next


        '-- Buscar las consultas que tienen que hacer un cambio de caracteres en ficheros
        'lanrato_matching_bills_configuracion 
        dt_2 = modelo_consultas.consulta_datatable(1, "SELECT m.ruta_ficheros_historicos, m.valor_inicio_fichero_qdoc, m.valor_fin_fichero_qdoc, m.campo_origen_programa FROM lanrato_matching_bills_configuracion as m WHERE m.filtro_ejecutar <= " & filtro_pedidos_albaran & " AND m.consulta_sql IS NULL")
        ' Configuration rows without SQL describe a QDOC edit: the element between
        ' valor_inicio_fichero_qdoc and valor_fin_fichero_qdoc receives campo_origen_programa,
        ' with its project and order placeholders filled.
        For Each row As Object In dt_2.Rows

            ' For ID_DOC X1 the file is X1.QDOC in ruta_ficheros_historicos followed by "X1\", and
            ' the temporary file is X1_.QDOC in the same folder.
            Dim direc_historico As String = row("ruta_ficheros_historicos") & id_doc_texto & "\"
            Dim nombre_fichero As String = id_doc_texto & ".QDOC"
            Dim nombre_fichero_ As String = id_doc_texto & "_.QDOC"
            ' Example: start <A>, end </A>, template @casar_proyecto and project P7 give the old
            ' value <A></A> and the new value <A>P7</A>, so only an empty element is filled. The
            ' values go into the file unescaped.
            Dim valor_old As String = row("valor_inicio_fichero_qdoc") & row("valor_fin_fichero_qdoc")
            Dim valor_new As String = row("valor_inicio_fichero_qdoc") & row("campo_origen_programa").ToString.Replace("@casar_proyecto", casar_proyecto_texto).Replace("@casar_pedido", casar_pedido_texto) & row("valor_fin_fichero_qdoc")

            Dim lineas() As String
            Dim contenido_archivo As String
            Try
                If System.IO.File.Exists(direc_historico & nombre_fichero) Then
                    lineas = System.IO.File.ReadAllLines(direc_historico & nombre_fichero)
                    contenido_archivo = ""
                    Dim hay_analitico As Boolean = False
                    For Each linea In lineas

                        If linea.ToString.Contains(valor_old) Then
                            linea = linea.Replace(valor_old, valor_new)
                            hay_analitico = True
                        End If
                        ' ReadAllLines drops the line breaks; lines are joined again with a
                        ' carriage return alone, with one after the last line too.
                        contenido_archivo = contenido_archivo & linea & vbCr
                    Next

                    ' When no empty element was found, the new element is inserted right after
                    ' <State01>No contabilizado</State01>, followed by a set of empty elements.
                    ' The insertion requires valor_new to contain the order text, and an empty
                    ' order text is contained in any string.
                    If hay_analitico = False Then
                        contenido_archivo = ""
                        For Each linea In lineas
                            If linea.ToString.Contains("<State01>No contabilizado</State01>") And valor_new.Contains(casar_pedido_texto) Then

                                linea = linea.Replace(
                                    "<State01>No contabilizado</State01>",
                                    "<State01>No contabilizado</State01>" & valor_new & "<Varchar02P></Varchar02P><Varchar03P></Varchar03P><Varchar04P></Varchar04P><Varchar06P></Varchar06P><State01P></State01P><State02P></State02P><Date01P></Date01P>"
                                )

                                hay_analitico = True
                            End If
                            contenido_archivo = contenido_archivo & linea & vbCr
                        Next
                    End If


                    ' CreateText replaces a temporary id_doc_.QDOC left from an earlier run. The
                    ' text is written as UTF-8 whatever the encoding of the original.
                    Dim escritor As System.IO.StreamWriter = System.IO.File.CreateText(direc_historico & nombre_fichero_)
                    escritor.Write(contenido_archivo)
                    escritor.Flush()
                    escritor.Close()

                    ' The original is deleted only after the new content has been fully written
                    ' and closed under the temporary name, which then takes the original name.
                    My.Computer.FileSystem.DeleteFile(direc_historico & nombre_fichero)
                    My.Computer.FileSystem.RenameFile(direc_historico & nombre_fichero_, nombre_fichero)

                End If
            Catch ex As Exception
                ' A file error is added to the message, and the loop goes on with the next
                ' configuration row.
                cadena_respuesta = "error_" & ex.Message & " - " & cadena_respuesta
            End Try


        Next


        ' The message lists failed statements and file errors, or says Correcto when there were
        ' none.
        If cadena_respuesta.Length = 0 Then
            cadena_respuesta = "Correcto"
        End If
        MsgBox(cadena_respuesta)
    End Sub

    ''' <summary>
    ''' Fills Analytic03 for every row of lanrato_temporal_ixteria without f_eliminar: documents
    ''' first, then the GENERAL_INDEX updates. There is no Try, so a file error stops the handler
    ''' before any statement runs. The empty-element search leaves an already filled document
    ''' unchanged on a rerun.
    ''' </summary>
    Private Sub bt_matching_prueba(sender As Object, e As EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_consultas As New Consultas(_permisos, _auth_id)

        '''' DEBUG

        Dim id_doc As String = Nothing
        Dim id_general_index As String = Nothing
        Dim casar_proyecto As String = Nothing
        Dim lista_qrys As List(Of String) = New List(Of String)()
        Dim dt As New DataTable

        ' Every row of lanrato_temporal_ixteria not marked with f_eliminar; id_doc,
        ' id_general_index and casar_proyecto are read from each row as strings.
        dt = modelo_consultas.consulta_datatable(1, "SELECT * FROM lanrato_temporal_ixteria WHERE f_eliminar IS NULL")


        For Each row In dt.Rows
            id_doc = row("id_doc")
            id_general_index = row("id_general_index")
            casar_proyecto = row("casar_proyecto")


            ''== crear la consulta sql que actualiza el proyecto en SAGE

            Dim qry_sage As String


            qry_sage = "UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [INVOICEHEADER$ANALYTIC03] = '@casar_proyecto' WHERE [ID_GENERAL_INDEX] = '@id_general_index';"

            ' Values are quoted with escapar_sql before they replace the placeholders in the
            ' GENERAL_INDEX update.
            qry_sage = qry_sage.ToString.Replace("@casar_proyecto", escapar_sql(casar_proyecto)).Replace("@id_general_index", escapar_sql(id_general_index))

            lista_qrys.Add(qry_sage)


            Dim direc_orig As String = "\\srv-documentos.example\Quantyca\Repositorio\Repositories\CuentaCliente_19593\Documents\" & id_doc & "\"
            Dim nombre_fichero As String = id_doc & ".QDOC"
            Dim nombre_fichero_ As String = id_doc & "_.QDOC"
            ' For project P7, <Analytic03></Analytic03> becomes <Analytic03>P7</Analytic03>.
            Dim valor_old As String = "<Analytic03></Analytic03>"
            Dim valor_new As String = "<Analytic03>" & casar_proyecto & "</Analytic03>"

            Dim lineas() As String
            Dim contenido_archivo As String
            If System.IO.File.Exists(direc_orig & nombre_fichero) Then
                lineas = System.IO.File.ReadAllLines(direc_orig & nombre_fichero)
                contenido_archivo = ""
                For Each linea In lineas
                    If linea.ToString.Contains(valor_old) Then
                        linea = linea.Replace(valor_old, valor_new)

                    End If
                    contenido_archivo = contenido_archivo & linea & vbCr
                Next

                Dim escritor As System.IO.StreamWriter = System.IO.File.CreateText(direc_orig & nombre_fichero_)
                escritor.Write(contenido_archivo)
                escritor.Flush()
                escritor.Close()

                My.Computer.FileSystem.DeleteFile(direc_orig & nombre_fichero)
                My.Computer.FileSystem.RenameFile(direc_orig & nombre_fichero_, nombre_fichero)

            End If

        Next

        ' Each result is logged with _auth_id and the time, as in bt_matching, and a 0 return does
        ' not stop the loop.
        For Each qry In lista_qrys
            Dim respuesta_query As Integer = modelo_consultas.ejecutar_update_sage(qry)
            Dim dt_ As New DataTable
            dt_.Columns.Add("resultado")
            dt_.Columns.Add("sql_")
            dt_.Columns.Add("e_crear")
            dt_.Columns.Add("f_crear")

            dt_.Rows.Add(IIf(respuesta_query = 0, "error", "correcto"), qry.Replace("'", """"), _auth_id, Now())


            modelo_consultas.insert_tabla(dt_, "lanrato_matching_bills_updates_ejecutados")
        Next

    End Sub

    ''' <summary>
    ''' Matches from a spreadsheet the user picks; leer_excel turns each row into a Hashtable keyed
    ''' by column header. A first pass edits the QDOC document of every row whose destino differs
    ''' from the literal compared below. A second pass fills the SQL templates with each row's
    ''' values and runs them. Failures from both passes are gathered into one message.
    ''' </summary>
    Private Sub bt_matching_excel(sender As Object, e As EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_consultas As New Consultas(_permisos, _auth_id)
        Dim modelo_formatos_excel As New Formatos_Excel(_permisos, _auth_id)

        Dim lista_excel As New List(Of Hashtable)
        Dim dialogo As New OpenFileDialog
        ' The dialog result is not checked; a cancelled dialog leaves FileName empty, and the next
        ' test turns that into the cancel message.
        dialogo.ShowDialog()
        Dim ruta_fichero As String = ""

        If dialogo.FileName <> "" Then
            ruta_fichero = dialogo.FileName
            lista_excel = modelo_formatos_excel.leer_excel(ruta_fichero)
        Else
            MsgBox("No hay fichero seleccionado. Proceso cancelado")
            Exit Sub
        End If

        ' These variables live outside both row loops, so a row lacking one of the headers keeps
        ' the value from the previous row that had it.
        Dim num_factura As String = Nothing
        Dim id_doc As String = Nothing
        Dim documento As String = Nothing

        Dim id_albaran As String = Nothing
        Dim id_general_index As String = Nothing
        Dim proyecto As String = Nothing
        Dim pedido_cliente As String = Nothing
        Dim destino_registro As String = Nothing

        If lista_excel.Count = 0 Then
            MsgBox("No hay registros para procesar. Proceso cancelado")
            Exit Sub
        End If

        Dim lista_qrys As List(Of String) = New List(Of String)()
        Dim dt As New DataTable
        Dim errores As String = ""

        ' First pass: document edits for every spreadsheet row, all done before any statement of
        ' the second pass runs.
        For i As Integer = 0 To lista_excel.Count - 1

            Dim dic As New Hashtable

            For Each navigator As DictionaryEntry In lista_excel.Item(i)

                If navigator.Key = "ID_DOC" Then
                    id_doc = navigator.Value
                ElseIf navigator.Key = "Proyecto" Then
                    proyecto = navigator.Value
                ElseIf navigator.Key = "Nº Pedido cliente" Then
                    pedido_cliente = navigator.Value
                ElseIf navigator.Key = "destino" Then
                    destino_registro = navigator.Value
                End If
            Next


            ' A row without a destino column compares Nothing with the literal, which VB treats as
            ' an empty string, so such rows are edited too.
            If destino_registro <> "sage" Then
                ''== ejecutar la parte de caracteres
                dt = modelo_consultas.consulta_datatable(1, "SELECT m.ruta_ficheros_historicos, m.valor_inicio_fichero_qdoc, m.valor_fin_fichero_qdoc, m.campo_origen_programa FROM lanrato_matching_bills_configuracion as m WHERE m.f_eliminar IS NULL AND m.filtro_ejecutar <= 1 AND m.consulta_sql IS NULL")
                ' Same document edit as in bt_matching, but using configuration rows not marked
                ' f_eliminar, with filtro_ejecutar fixed at 1 or less, and the values of this
                ' spreadsheet row.
                For Each row As Object In dt.Rows

                    Dim direc_historico As String = row("ruta_ficheros_historicos") & id_doc & "\"
                    Dim nombre_fichero As String = id_doc & ".QDOC"
                    Dim nombre_fichero_ As String = id_doc & "_.QDOC"
                    Dim valor_old As String = row("valor_inicio_fichero_qdoc") & row("valor_fin_fichero_qdoc")
                    Dim valor_new As String = row("valor_inicio_fichero_qdoc") & row("campo_origen_programa").ToString.Replace("@casar_proyecto", proyecto).Replace("@casar_pedido", pedido_cliente) & row("valor_fin_fichero_qdoc")

                    Dim lineas() As String
                    Dim contenido_archivo As String
                    Try
                        If System.IO.File.Exists(direc_historico & nombre_fichero) Then
                            lineas = System.IO.File.ReadAllLines(direc_historico & nombre_fichero)
                            contenido_archivo = ""
                            Dim hay_analitico As Boolean = False
                            For Each linea In lineas
                                If linea.ToString.Contains(valor_old) Then
                                    linea = linea.Replace(valor_old, valor_new)
                                    hay_analitico = True
                                End If
                                contenido_archivo = contenido_archivo & linea & vbCr
                            Next

                            '-- Si el valor a insertar no contiene informacion de proyecto, se busca el campo <State01>No contabilizado</State01> y se reemplaza por su valor + el nuevo valor
                            If hay_analitico = False Then
                                contenido_archivo = ""
                                For Each linea In lineas
                                    ' As in bt_matching, insertion after the State01 marker
                                    ' requires valor_new to contain the order text.
                                    If linea.ToString.Contains("<State01>No contabilizado</State01>") And valor_new.Contains(pedido_cliente) Then
                                        linea = linea.Replace(
                                        "<State01>No contabilizado</State01>",
                                        "<State01>No contabilizado</State01>" & valor_new & "<Varchar02P></Varchar02P><Varchar03P></Varchar03P><Varchar04P></Varchar04P><Varchar06P></Varchar06P><State01P></State01P><State02P></State02P><Date01P></Date01P>")
                                        hay_analitico = True
                                    End If
                                    contenido_archivo = contenido_archivo & linea & vbCr
                                Next
                            End If

                            Dim escritor As System.IO.StreamWriter = System.IO.File.CreateText(direc_historico & nombre_fichero_)
                            escritor.Write(contenido_archivo)
                            escritor.Flush()
                            escritor.Close()

                            My.Computer.FileSystem.DeleteFile(direc_historico & nombre_fichero)
                            My.Computer.FileSystem.RenameFile(direc_historico & nombre_fichero_, nombre_fichero)
                        End If
                    Catch ex As Exception
                        errores = "error_" & ex.Message & " - " & errores
                    End Try

                Next
            End If

        Next


        For i As Integer = 0 To lista_excel.Count - 1
            Dim dic As New Hashtable


            '-- capturar los elementos del excel con los que va a trabajar el programa
            For Each navigator As DictionaryEntry In lista_excel.Item(i)

                ' The second pass reads more headers: Ref for @documento, plus INVOICENUMBER,
                ' ID_GENERAL_INDEX and IdAlbaranPro, each with one value per row.
                If navigator.Key = "ID_DOC" Then
                    id_doc = navigator.Value
                ElseIf navigator.Key = "Proyecto" Then
                    proyecto = navigator.Value
                ElseIf navigator.Key = "Nº Pedido cliente" Then
                    pedido_cliente = navigator.Value
                ElseIf navigator.Key = "Ref" Then
                    documento = navigator.Value
                ElseIf navigator.Key = "INVOICENUMBER" Then
                    num_factura = navigator.Value
                ElseIf navigator.Key = "ID_GENERAL_INDEX" Then
                    id_general_index = navigator.Value
                ElseIf navigator.Key = "IdAlbaranPro" Then
                    id_albaran = navigator.Value
                End If
            Next

            '-- cargar las consultas a ejecutar y guardar la respuesta en la base de datos

            dt = modelo_consultas.consulta_datatable(1, "SELECT m.consulta_sql FROM lanrato_matching_bills_configuracion as m WHERE m.f_eliminar IS NULL AND m.filtro_ejecutar <= 1 AND m.consulta_sql IS NOT NULL")

            ' One statement per template for this row, with its single IdAlbaranPro; this pass
            ' covers every row, whatever its destino.
            For Each row As Object In dt.Rows
                Dim consulta_replace As String = row("consulta_sql").ToString.Replace("@documento", escapar_sql(documento)).Replace("@IdAlbaranPro", escapar_sql(id_albaran)).Replace("@num_factura", escapar_sql(num_factura)).Replace("@casar_proyecto", escapar_sql(proyecto)).Replace("@casar_pedido", escapar_sql(pedido_cliente)).Replace("@id_general_index", escapar_sql(id_general_index))
                lista_qrys.Add(consulta_replace)
            Next

            For Each consulta In lista_qrys
                Dim respuesta_query As Integer = modelo_consultas.ejecutar_update_sage(consulta)
                Dim dt_ As New DataTable
                dt_.Columns.Add("resultado")
                dt_.Columns.Add("sql_")
                dt_.Columns.Add("e_crear")
                dt_.Columns.Add("f_crear")

                dt_.Rows.Add(IIf(respuesta_query = 0, "error", "correcto"), consulta.Replace("'", """"), _auth_id, Now())


                modelo_consultas.insert_tabla(dt_, "lanrato_matching_bills_updates_ejecutados")
                ' Failed statements are prepended to errores, like the file errors of the first
                ' pass.
                If respuesta_query = 0 Then errores = "error_" & consulta.ToString & " - " & errores
            Next


            ' Emptied after each row so the next row runs only its own statements.
            lista_qrys.Clear()

        Next

        ' A statement or document edit that failed is listed instead of the success message.
        MsgBox(If(errores.Length = 0, "Proceso terminado correctamente", errores))

    End Sub

    ''' <summary>
    ''' Edit button of the invoice number: stores the current text in Tag and toggles Enabled, but
    ''' only when the box is not empty. Tag is overwritten on every press, including the press that
    ''' turns editing off. The old number bt_matching_manual replaces is therefore whatever the box
    ''' held at the last press.
    ''' </summary>
    Private Sub enable_tb_num_factura(ByVal sender As Object, ByVal e As System.EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_funciones As New Funciones(_permisos, _auth_id)

        Dim tb_num_factura As New TextBox
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_num_factura" Then
                tb_num_factura = objcontrol
                tb_num_factura.Tag = tb_num_factura.Text
                Exit For
            End If
        Next

        If tb_num_factura.TextLength <> 0 Then
            If tb_num_factura.Enabled = True Then
                tb_num_factura.Enabled = False
            Else
                tb_num_factura.Enabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Edit button of the invoice date: toggles the picker, even when no invoice is loaded.
    ''' </summary>
    Private Sub enable_tb_fecha_factura(ByVal sender As Object, ByVal e As System.EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_funciones As New Funciones(_permisos, _auth_id)

        Dim dtp_fecha_factura As New DateTimePicker
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of DateTimePicker)(Me)
            If objcontrol.Name = "dtp_fecha_factura" Then
                dtp_fecha_factura = objcontrol
                Exit For
            End If
        Next

        If dtp_fecha_factura.Enabled = True Then
            dtp_fecha_factura.Enabled = False
        Else
            dtp_fecha_factura.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Shared handler for both save buttons. bt_caller.Name picks the branch, so the names given in
    ''' llenar_tlp_Facturas_lanrato must stay "bt_guardar_fecha_fatura" and "bt_guardar_num_fatura".
    ''' Documents are rewritten first, then the SQL statements run and each one is logged on its
    ''' own.
    ''' </summary>
    Private Sub bt_matching_manual(sender As Object, e As EventArgs)


        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_consultas As New Consultas(_permisos, _auth_id)
        Dim modelo_funciones As New Funciones(_permisos, _auth_id)

        Dim bt_caller = New Button()
        bt_caller = sender

        Dim num_factura_replace As String = ""
        Dim concepto_factura_replace As String = ""
        Dim concepto_factura_busqueda As String = ""
        Dim num_factura_busqueda As String = ""

        ''----------------------------------------''
        '----- crear instancia de los controles ----'
        ''----------------------------------------''
        Dim id_doc As String = Nothing
        Dim id_general_index As String = Nothing
        Dim id_casar_fecha_factura As String = Nothing
        '----------------------------------------'
        Dim lista_qrys As List(Of String) = New List(Of String)()
        Dim txt_ As New TextBox
        Dim date_time_picker_ As New DateTimePicker

        ' Values of the invoice picked by double-click; the date branch replaces them with each
        ' selected row's own ids.
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of TextBox)(Me)
            If objcontrol.Name = "tb_id_doc" Then
                id_doc = objcontrol.Text
            ElseIf objcontrol.Name = "tb_id_general_index" Then
                id_general_index = objcontrol.Text
            End If
        Next

        Dim id_doc_update As New List(Of Hashtable)
        ' The caller's Name selects the change; any other caller leaves both lists empty, and only
        ' the final message appears.
        If bt_caller.Name = "bt_guardar_fecha_fatura" Then

            For Each objcontrol2 As Control In modelo_funciones.ObtenerControles(Of DateTimePicker)(Me)
                If objcontrol2.Name = "dtp_fecha_factura" Then
                    date_time_picker_ = objcontrol2
                    Dim fecha_factura_nueva As DateTime = date_time_picker_.Value
                    ' In a custom format, / stands for the culture's date separator, so 5 March
                    ' 2021 becomes 05/03/2021 where that separator is /. The same text goes to the
                    ' database and into the document.
                    id_casar_fecha_factura = fecha_factura_nueva.ToString("dd/MM/yyyy")
                    Exit For
                End If
            Next


            '-- buscar el id_doc del control seleccionado
            Dim dtg_Facturas_lanrato As New DataGridView
            For Each objcontrol2 As Control In modelo_funciones.ObtenerControles(Of DataGridView)(Me)
                If objcontrol2.Name = "dtg_Facturas_lanrato" Then
                    dtg_Facturas_lanrato = objcontrol2
                    Exit For
                End If
            Next

            ' Date changes apply to every selected row of the invoice grid; each row gives two
            ' statements and one file edit.
            For Each Fila In dtg_Facturas_lanrato.SelectedRows
                id_doc = Fila.cells("ID_DOC").value
                id_general_index = Fila.cells("ID_GENERAL_INDEX").value
                ' The grid's own date text is the old value searched for in the document, as in
                ' <InvoiceDate>old</InvoiceDate> and <value>old</value>.
                Dim fecha_general_index As String = Fila.cells("Fecha Factura").value

                ' Both the GENERAL_INDEX row and the CMT_ASIENTO rows whose GUID_EFF2 equals the
                ' document id receive the date text built above.
                Dim str_update_general_index As String = "UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [INVOICEHEADER$INVOICEDATE] = '@casar_fecha' WHERE [ID_GENERAL_INDEX] = '@id_general_index';"
                str_update_general_index = str_update_general_index.ToString.Replace("@casar_fecha", escapar_sql(id_casar_fecha_factura)).Replace("@id_general_index", escapar_sql(id_general_index))
                lista_qrys.Add(str_update_general_index)

                Dim str_update_asientos As String = "UPDATE [Lanrato_19593].[dbo].[CMT_ASIENTO] SET [FECHA] = '@casar_fecha', [FECHA_OP] = '@casar_fecha', [FECHA_EX] = '@casar_fecha' WHERE [GUID_EFF2] = '@id_doc';"
                str_update_asientos = str_update_asientos.ToString.Replace("@casar_fecha", escapar_sql(id_casar_fecha_factura)).Replace("@id_doc", escapar_sql(id_doc))
                lista_qrys.Add(str_update_asientos)


                ' Slots 2 and 3 are empty in the date branch, and the file loop skips empty old
                ' values.
                Dim id_doc_add As New Hashtable From {
                    {"valor_old", "<InvoiceDate>" & fecha_general_index & "</InvoiceDate>"},
                    {"valor_new", "<InvoiceDate>" & id_casar_fecha_factura & "</InvoiceDate>"},
                    {"valor_old1", "<value>" & fecha_general_index & "</value>"},
                    {"valor_new1", "<value>" & id_casar_fecha_factura & "</value>"},
                    {"valor_old2", ""},
                    {"valor_new2", ""},
                    {"valor_old3", ""},
                    {"valor_new3", ""},
                    {"id_doc", id_doc}
                }
                id_doc_update.Add(id_doc_add)
            Next

        ElseIf bt_caller.Name = "bt_guardar_num_fatura" Then


            For Each objcontrol2 As Control In modelo_funciones.ObtenerControles(Of TextBox)(Me)
                If objcontrol2.Name = "tb_razon_social" Then
                    concepto_factura_busqueda = objcontrol2.Text
                    ' Drops the last two characters of the company name before building the
                    ' concept, e.g. "ABCDEF" becomes "ABCD". tb_razon_social is filled by a
                    ' double-click in the supplier grid. The button path in
                    ' llamar_datos_proveedor_desde_button leaves it as it was, possibly empty.
                    concepto_factura_busqueda = concepto_factura_busqueda.Substring(0, Math.Max(concepto_factura_busqueda.Length - 2, 0))
                    Exit For
                End If
            Next

            For Each objcontrol2 As Control In modelo_funciones.ObtenerControles(Of TextBox)(Me)
                If objcontrol2.Name = "tb_num_factura" Then
                    txt_ = objcontrol2
                    ' The old number comes from the Tag set by enable_tb_num_factura, the new
                    ' number from the box.
                    num_factura_busqueda = txt_.Tag
                    ' Example: Tag F-1, new text F-2 and trimmed company name ABCD put the old
                    ' concept "Fra. F-1 * ABCD" in concepto_factura_replace and the new concept
                    ' "Fra. F-2 * ABCD" in concepto_factura_busqueda.
                    concepto_factura_replace = "Fra. " & num_factura_busqueda & " * " & concepto_factura_busqueda

                    num_factura_replace = txt_.Text
                    concepto_factura_busqueda = "Fra. " & num_factura_replace & " * " & concepto_factura_busqueda

                    ' Only the new concept is cut to 49 characters; the old one is searched for in
                    ' the document at full length.
                    If concepto_factura_busqueda.Length > 49 Then
                        concepto_factura_busqueda = concepto_factura_busqueda.Substring(0, 49)
                    End If

                    Exit For
                End If
            Next

            ' Number changes use the ids in the hidden boxes, so they affect only the invoice last
            ' picked by double-click, not the grid selection.
            Dim str_update As String = "UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [INVOICEHEADER$INVOICENUMBER] = '@casar_num_factura', [INVOICEHEADER$INVOICECONCEPTO] = '@casar_concepto_factura' WHERE [ID_GENERAL_INDEX] = '@id_general_index';"
            str_update = str_update.ToString.Replace("@casar_num_factura", escapar_sql(num_factura_replace)).Replace("@casar_concepto_factura", escapar_sql(concepto_factura_busqueda)).Replace("@id_general_index", escapar_sql(id_general_index))
            lista_qrys.Add(str_update)

            ' CMT_ASIENTO rows whose GUID_EFF2 equals the ID_DOC get the same concept and number
            ' as the index row.
            Dim str_update_asientos As String = "UPDATE [Lanrato_19593].[dbo].[CMT_ASIENTO] SET [CONCEPTO] = '@casar_concepto_factura', [NUMFACTURA] = '@casar_num_factura' WHERE [GUID_EFF2] = '@id_doc';"
            str_update_asientos = str_update_asientos.ToString.Replace("@casar_concepto_factura", escapar_sql(concepto_factura_busqueda)).Replace("@casar_num_factura", escapar_sql(num_factura_replace)).Replace("@id_doc", escapar_sql(id_doc))
            lista_qrys.Add(str_update_asientos)

            ' Four replacements for the document: the number element, the concept element and the
            ' matching <value> entries. The concept pairs only cover the start of the element, so
            ' any text after the concept is kept.
            Dim id_doc_add As New Hashtable From {
                {"valor_old", "<InvoiceNumber>" & num_factura_busqueda & "</InvoiceNumber>"},
                {"valor_new", "<InvoiceNumber>" & num_factura_replace & "</InvoiceNumber>"},
                {"valor_old1", "<InvoiceConcepto>" & concepto_factura_replace},
                {"valor_new1", "<InvoiceConcepto>" & concepto_factura_busqueda},
                {"valor_old2", "<value>" & concepto_factura_replace},
                {"valor_new2", "<value>" & concepto_factura_busqueda},
                {"valor_old3", "<value>" & num_factura_busqueda & "</value>"},
                {"valor_new3", "<value>" & num_factura_replace & "</value>"},
                {"id_doc", id_doc}
            }

            id_doc_update.Add(id_doc_add)


        End If

        ' Each pending edit rewrites the document named by the ID_DOC read back from its
        ' Hashtable.
        For i As Integer = 0 To id_doc_update.Count - 1

            Dim valor_old As String = ""
            Dim valor_new As String = ""
            Dim valor_old1 As String = ""
            Dim valor_new1 As String = ""
            Dim valor_old2 As String = ""
            Dim valor_new2 As String = ""
            Dim valor_old3 As String = ""
            Dim valor_new3 As String = ""
            Dim id_doc_replace As String = ""


            Dim dic As New Hashtable

            For Each navigator As DictionaryEntry In id_doc_update.Item(i)

                If navigator.Key = "valor_old" Then
                    valor_old = navigator.Value
                ElseIf navigator.Key = "valor_old1" Then
                    valor_old1 = navigator.Value
                ElseIf navigator.Key = "valor_old2" Then
                    valor_old2 = navigator.Value
                ElseIf navigator.Key = "valor_old3" Then
                    valor_old3 = navigator.Value
                ElseIf navigator.Key = "valor_new" Then
                    valor_new = navigator.Value
                ElseIf navigator.Key = "valor_new1" Then
                    valor_new1 = navigator.Value
                ElseIf navigator.Key = "valor_new2" Then
                    valor_new2 = navigator.Value
                ElseIf navigator.Key = "valor_new3" Then
                    valor_new3 = navigator.Value
                ElseIf navigator.Key = "id_doc" Then
                    id_doc = navigator.Value
                End If
            Next

            Dim direc_orig As String = "\\srv-documentos.example\Quantyca\Repositorio\Repositories\CuentaCliente_19593\Documents\" & id_doc & "\"
            Dim nombre_fichero As String = id_doc & ".QDOC"
            Dim nombre_fichero_ As String = id_doc & "_.QDOC"


            Dim lineas() As String
            Dim contenido_archivo As String
            If System.IO.File.Exists(direc_orig & nombre_fichero) Then
                lineas = System.IO.File.ReadAllLines(direc_orig & nombre_fichero)
                contenido_archivo = ""
                For Each linea In lineas
                    ' A line gets at most one of the four replacements, the first pattern it
                    ' contains; a line holding both the number element and a <value> entry gets
                    ' only the number change.
                    If linea.ToString.Contains(valor_old) Then
                        If valor_old <> "" Then
                            linea = linea.Replace(valor_old, valor_new)
                        End If
                    ElseIf linea.ToString.Contains(valor_old1) Then
                        If valor_old1 <> "" Then
                            linea = linea.Replace(valor_old1, valor_new1)
                        End If
                    ElseIf linea.ToString.Contains(valor_old2) Then
                        If valor_old2 <> "" Then
                            linea = linea.Replace(valor_old2, valor_new2)
                        End If
                    ElseIf linea.ToString.Contains(valor_old3) Then
                        If valor_old3 <> "" Then
                            linea = linea.Replace(valor_old3, valor_new3)
                        End If
                    End If

                    ' Lines are joined with carriage returns only, as in bt_matching.
                    contenido_archivo = contenido_archivo & linea & vbCr
                Next

                Dim escritor As System.IO.StreamWriter = System.IO.File.CreateText(direc_orig & nombre_fichero_)
                escritor.Write(contenido_archivo)
                escritor.Flush()
                escritor.Close()

                My.Computer.FileSystem.DeleteFile(direc_orig & nombre_fichero)
                My.Computer.FileSystem.RenameFile(direc_orig & nombre_fichero_, nombre_fichero)

            End If

        Next

        ' The closing message below is the same whatever the statements return; only the log table
        ' records which ones failed.
        For Each qry In lista_qrys
            Dim respuesta_query As Integer = modelo_consultas.ejecutar_update_sage(qry)
            Dim dt_ As New DataTable
            dt_.Columns.Add("resultado")
            dt_.Columns.Add("sql_")
            dt_.Columns.Add("e_crear")
            dt_.Columns.Add("f_crear")

            dt_.Rows.Add(IIf(respuesta_query = 0, "error", "correcto"), qry.Replace("'", """"), _auth_id, Now())


            modelo_consultas.insert_tabla(dt_, "lanrato_matching_bills_updates_ejecutados")
        Next
        MsgBox("Se han modificado los registros solicitados")
        ' In the date branch txt_ is still the unattached TextBox created above, and in the number
        ' branch date_time_picker_ is, so each of these lines only affects the control its branch
        ' actually found.
        txt_.Enabled = False
        date_time_picker_.Enabled = False
    End Sub

    ''' <summary>
    ''' Mail button handler: collects the selected invoice row and, when exactly one order row is
    ''' selected, its NumeroPedido, then opens Email_compradores with them and the user's mail
    ''' account. Exactly one invoice row must be selected; otherwise a message is shown and nothing
    ''' opens.
    ''' </summary>
    Private Sub bt_devolver_factura_Click(sender As Object, e As EventArgs)
        ''----------------------------------------''
        '----- crear una instancia de la clase ----'
        ''----------------------------------------''
        Dim modelo_funciones As New Funciones(_permisos, _auth_id)
        Dim dtg_facturas_lanrato As New DataGridView
        Dim tlp_Facturas_lanrato As New TableLayoutPanel
        Dim tlp_pedidos_albaranes_sage As New TableLayoutPanel


        '-- buscar el tablelayoutpanel de facturas de lanrato para buscar su datagridview y almacenar su contenido
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
            If objcontrol.Name = "tlp_Facturas_lanrato" Then
                tlp_Facturas_lanrato = objcontrol
                Exit For
            End If
        Next

        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of DataGridView)(tlp_Facturas_lanrato)
            If objcontrol.Name = "dtg_Facturas_lanrato" Then
                dtg_facturas_lanrato = objcontrol
                Exit For
            End If
        Next

        '-- buscar el tablelayoutpanel de pedidos y albaranes de sage para buscar su datagridview y almacenar su contenido
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of TableLayoutPanel)(Me)
            If objcontrol.Name = "tlp_pedidos_albaranes_sage" Then
                tlp_pedidos_albaranes_sage = objcontrol
                Exit For
            End If
        Next

        Dim dtg_pedidos_albaranes_sage As New DataGridView
        For Each objcontrol As Control In modelo_funciones.ObtenerControles(Of DataGridView)(tlp_pedidos_albaranes_sage)
            If objcontrol.Name = "dtg_pedidos_albaranes_sage" Then
                dtg_pedidos_albaranes_sage = objcontrol
                Exit For
            End If
        Next

        ''----------------------------------------''
        '--------- obtener email del usuario ------'
        ''----------------------------------------''
        ''--buscar el email del usuario LOGADO
        Dim dt As New DataTable
        ' cuenta_mail and pass take the values of the last row returned; with no rows they keep
        ' their earlier values.
        dt = modelo_funciones.datos_cuenta_mail(1)


        For Each Registro In dt.Rows
            cuenta_mail = Registro("cuenta_mail_solvirel")
            pass = Registro("password")
        Next

        Dim num_pedido As String = ""
        ' With no order row selected, or several, the mail is prepared with an empty order number.
        If dtg_pedidos_albaranes_sage.SelectedRows.Count = 1 Then
            num_pedido = dtg_pedidos_albaranes_sage.SelectedRows(0).Cells("NumeroPedido").Value.ToString
        End If

        If dtg_facturas_lanrato.SelectedRows.Count = 1 Then
            For Each objcontrol As DataGridViewRow In dtg_facturas_lanrato.SelectedRows
                Dim fila_reg As DataGridViewRow = objcontrol

                Dim dt_facturas_lanrato As New DataTable

                ' The table gets one column per grid column, named after it, and NumeroPedido is
                ' added after them.
                For Each objcontrol2 As DataGridViewColumn In dtg_facturas_lanrato.Columns

                    dt_facturas_lanrato.Columns.Add(objcontrol2.Name)

                Next

                Dim dr_2 As DataRow

                dr_2 = dt_facturas_lanrato.NewRow()

                For a As Integer = 0 To dtg_facturas_lanrato.ColumnCount - 1

                    ' Each cell is copied as text; a DBNull cell becomes an empty string.
                    dr_2.Item(a) = fila_reg.Cells(a).Value.ToString

                Next
                dt_facturas_lanrato.Columns.Add("NumeroPedido")
                dr_2.Item("NumeroPedido") = num_pedido
                dt_facturas_lanrato.Rows.Add(dr_2)

                If dt_facturas_lanrato.Rows.Count = 0 Then
                    MsgBox("No ha seleccionado ninguna Factura para devolver. Proceso cancelado")
                    Exit Sub
                End If

                ' A new form opens each time; it receives the table, the mail account, _auth_id
                ' and account id 1 through its public fields.
                Dim nuevo_formulario As New Email_compradores
                nuevo_formulario.dt_factura_devuelta = dt_facturas_lanrato
                nuevo_formulario.cuenta_mail = cuenta_mail
                nuevo_formulario.pass = pass
                nuevo_formulario.id_cuenta_mail_solvirel = 1
                nuevo_formulario._auth_id = _auth_id

                ' Show is non-modal and returns at once, so this form stays usable while the mail
                ' form is open.
                nuevo_formulario.Show()

            Next
        Else
            MsgBox("Solo puede seleccionar una Factura. Proceso cancelado")
            Exit Sub
        End If
    End Sub
End Class
