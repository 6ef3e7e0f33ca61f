<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Estado_Facturas
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tlp_estado_facturas = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_limpiar_estado_facturas = New System.Windows.Forms.Button()
        Me.bt_todos_ninguno = New System.Windows.Forms.Button()
        Me.bt_cambiar_correo = New System.Windows.Forms.Button()
        Me.bt_nuevo_proveedor = New System.Windows.Forms.Button()
        Me.gb_estado_facturas = New System.Windows.Forms.GroupBox()
        Me.dtg_estado_facturas = New System.Windows.Forms.DataGridView()
        Me.bt_solo_habituales = New System.Windows.Forms.Button()
        Me.bt_quitar_habitual = New System.Windows.Forms.Button()
        Me.tlp_buscar = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_buscar = New System.Windows.Forms.Button()
        Me.tb_buscar = New System.Windows.Forms.TextBox()
        Me.bt_anadir_habitual = New System.Windows.Forms.Button()
        Me.bt_quitar_proveedor = New System.Windows.Forms.Button()
        Me.bt_enviar = New System.Windows.Forms.Button()
        Me.tlp_casados = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_seleccionados = New System.Windows.Forms.Button()
        Me.tb_seleccionados = New System.Windows.Forms.TextBox()
        Me.bt_anadir_proveedor = New System.Windows.Forms.Button()
        Me.tlp_fecha_inicio = New System.Windows.Forms.TableLayoutPanel()
        Me.lb_fecha_inicio = New System.Windows.Forms.Label()
        Me.dtp_desde = New System.Windows.Forms.DateTimePicker()
        Me.tlp_total_pagares = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_total_proveedores = New System.Windows.Forms.Button()
        Me.tb_total_proveedores = New System.Windows.Forms.TextBox()
        Me.gb_proveedores = New System.Windows.Forms.GroupBox()
        Me.dtg_proveedores = New System.Windows.Forms.DataGridView()
        Me.gb_proveedores_envio = New System.Windows.Forms.GroupBox()
        Me.dtg_proveedores_envio = New System.Windows.Forms.DataGridView()
        Me.tlp_estado_facturas.SuspendLayout()
        Me.gb_estado_facturas.SuspendLayout()
        CType(Me.dtg_estado_facturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlp_buscar.SuspendLayout()
        Me.tlp_casados.SuspendLayout()
        Me.tlp_fecha_inicio.SuspendLayout()
        Me.tlp_total_pagares.SuspendLayout()
        Me.gb_proveedores.SuspendLayout()
        CType(Me.dtg_proveedores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb_proveedores_envio.SuspendLayout()
        CType(Me.dtg_proveedores_envio, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlp_estado_facturas
        '
        Me.tlp_estado_facturas.BackgroundImage = My.Resources.Resources.logo_solvirel
        Me.tlp_estado_facturas.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tlp_estado_facturas.ColumnCount = 10
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_estado_facturas.Controls.Add(Me.bt_limpiar_estado_facturas, 5, 1)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_todos_ninguno, 2, 0)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_cambiar_correo, 4, 1)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_nuevo_proveedor, 3, 1)
        Me.tlp_estado_facturas.Controls.Add(Me.gb_estado_facturas, 0, 7)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_solo_habituales, 2, 1)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_quitar_habitual, 1, 1)
        Me.tlp_estado_facturas.Controls.Add(Me.tlp_buscar, 3, 0)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_anadir_habitual, 0, 1)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_quitar_proveedor, 7, 1)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_enviar, 8, 0)
        Me.tlp_estado_facturas.Controls.Add(Me.tlp_casados, 6, 0)
        Me.tlp_estado_facturas.Controls.Add(Me.bt_anadir_proveedor, 6, 1)
        Me.tlp_estado_facturas.Controls.Add(Me.tlp_fecha_inicio, 1, 0)
        Me.tlp_estado_facturas.Controls.Add(Me.tlp_total_pagares, 5, 0)
        Me.tlp_estado_facturas.Controls.Add(Me.gb_proveedores, 0, 2)
        Me.tlp_estado_facturas.Controls.Add(Me.gb_proveedores_envio, 5, 2)
        Me.tlp_estado_facturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_estado_facturas.Location = New System.Drawing.Point(0, 0)
        Me.tlp_estado_facturas.Name = "tlp_estado_facturas"
        Me.tlp_estado_facturas.RowCount = 11
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_estado_facturas.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_estado_facturas.Size = New System.Drawing.Size(1004, 686)
        Me.tlp_estado_facturas.TabIndex = 1
        '
        'bt_limpiar_estado_facturas
        '
        Me.bt_limpiar_estado_facturas.BackgroundImage = My.Resources.Resources.limpiar
        Me.bt_limpiar_estado_facturas.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_limpiar_estado_facturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_limpiar_estado_facturas.Location = New System.Drawing.Point(503, 65)
        Me.bt_limpiar_estado_facturas.Name = "bt_limpiar_estado_facturas"
        Me.bt_limpiar_estado_facturas.Size = New System.Drawing.Size(94, 56)
        Me.bt_limpiar_estado_facturas.TabIndex = 27
        Me.bt_limpiar_estado_facturas.UseVisualStyleBackColor = True
        '
        'bt_todos_ninguno
        '
        Me.bt_todos_ninguno.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_todos_ninguno.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_todos_ninguno.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_todos_ninguno.Location = New System.Drawing.Point(203, 3)
        Me.bt_todos_ninguno.Name = "bt_todos_ninguno"
        Me.bt_todos_ninguno.Size = New System.Drawing.Size(94, 56)
        Me.bt_todos_ninguno.TabIndex = 26
        Me.bt_todos_ninguno.Tag = "0"
        Me.bt_todos_ninguno.Text = "Marcar"
        Me.bt_todos_ninguno.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_todos_ninguno.UseVisualStyleBackColor = True
        '
        'bt_cambiar_correo
        '
        Me.bt_cambiar_correo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_cambiar_correo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_cambiar_correo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_cambiar_correo.Location = New System.Drawing.Point(403, 65)
        Me.bt_cambiar_correo.Name = "bt_cambiar_correo"
        Me.bt_cambiar_correo.Size = New System.Drawing.Size(94, 56)
        Me.bt_cambiar_correo.TabIndex = 17
        Me.bt_cambiar_correo.Text = "Modificar Email"
        Me.bt_cambiar_correo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_cambiar_correo.UseVisualStyleBackColor = True
        '
        'bt_nuevo_proveedor
        '
        Me.bt_nuevo_proveedor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_nuevo_proveedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_nuevo_proveedor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_nuevo_proveedor.Location = New System.Drawing.Point(303, 65)
        Me.bt_nuevo_proveedor.Name = "bt_nuevo_proveedor"
        Me.bt_nuevo_proveedor.Size = New System.Drawing.Size(94, 56)
        Me.bt_nuevo_proveedor.TabIndex = 16
        Me.bt_nuevo_proveedor.Text = "Nuevo Proveedor"
        Me.bt_nuevo_proveedor.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_nuevo_proveedor.UseVisualStyleBackColor = True
        '
        'gb_estado_facturas
        '
        Me.tlp_estado_facturas.SetColumnSpan(Me.gb_estado_facturas, 10)
        Me.gb_estado_facturas.Controls.Add(Me.dtg_estado_facturas)
        Me.gb_estado_facturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_estado_facturas.Location = New System.Drawing.Point(3, 437)
        Me.gb_estado_facturas.Name = "gb_estado_facturas"
        Me.tlp_estado_facturas.SetRowSpan(Me.gb_estado_facturas, 4)
        Me.gb_estado_facturas.Size = New System.Drawing.Size(998, 246)
        Me.gb_estado_facturas.TabIndex = 15
        Me.gb_estado_facturas.TabStop = False
        Me.gb_estado_facturas.Text = "Facturas del proveedor seleccionado desde la fecha indicada"
        '
        'dtg_estado_facturas
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dtg_estado_facturas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dtg_estado_facturas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dtg_estado_facturas.DefaultCellStyle = DataGridViewCellStyle2
        Me.dtg_estado_facturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtg_estado_facturas.Location = New System.Drawing.Point(3, 16)
        Me.dtg_estado_facturas.Name = "dtg_estado_facturas"
        Me.dtg_estado_facturas.Size = New System.Drawing.Size(992, 227)
        Me.dtg_estado_facturas.TabIndex = 6
        '
        'bt_solo_habituales
        '
        Me.bt_solo_habituales.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_solo_habituales.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_solo_habituales.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_solo_habituales.Location = New System.Drawing.Point(203, 65)
        Me.bt_solo_habituales.Name = "bt_solo_habituales"
        Me.bt_solo_habituales.Size = New System.Drawing.Size(94, 56)
        Me.bt_solo_habituales.TabIndex = 14
        Me.bt_solo_habituales.Text = "Ver Solo Habituales"
        Me.bt_solo_habituales.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_solo_habituales.UseVisualStyleBackColor = True
        '
        'bt_quitar_habitual
        '
        Me.bt_quitar_habitual.BackgroundImage = My.Resources.Resources.menos1
        Me.bt_quitar_habitual.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_quitar_habitual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_quitar_habitual.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_quitar_habitual.Location = New System.Drawing.Point(103, 65)
        Me.bt_quitar_habitual.Name = "bt_quitar_habitual"
        Me.bt_quitar_habitual.Size = New System.Drawing.Size(94, 56)
        Me.bt_quitar_habitual.TabIndex = 13
        Me.bt_quitar_habitual.Text = "Habituales"
        Me.bt_quitar_habitual.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_quitar_habitual.UseVisualStyleBackColor = True
        '
        'tlp_buscar
        '
        Me.tlp_buscar.ColumnCount = 1
        Me.tlp_estado_facturas.SetColumnSpan(Me.tlp_buscar, 2)
        Me.tlp_buscar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_buscar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_buscar.Controls.Add(Me.bt_buscar, 0, 0)
        Me.tlp_buscar.Controls.Add(Me.tb_buscar, 0, 1)
        Me.tlp_buscar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_buscar.Location = New System.Drawing.Point(303, 3)
        Me.tlp_buscar.Name = "tlp_buscar"
        Me.tlp_buscar.RowCount = 2
        Me.tlp_buscar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_buscar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_buscar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_buscar.Size = New System.Drawing.Size(194, 56)
        Me.tlp_buscar.TabIndex = 12
        '
        'bt_buscar
        '
        Me.bt_buscar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_buscar.Location = New System.Drawing.Point(3, 3)
        Me.bt_buscar.Name = "bt_buscar"
        Me.bt_buscar.Size = New System.Drawing.Size(188, 22)
        Me.bt_buscar.TabIndex = 6
        Me.bt_buscar.Text = "Buscar Proveedor"
        Me.bt_buscar.UseVisualStyleBackColor = True
        '
        'tb_buscar
        '
        Me.tb_buscar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_buscar.Location = New System.Drawing.Point(3, 31)
        Me.tb_buscar.Name = "tb_buscar"
        Me.tb_buscar.Size = New System.Drawing.Size(188, 20)
        Me.tb_buscar.TabIndex = 1
        '
        'bt_anadir_habitual
        '
        Me.bt_anadir_habitual.BackgroundImage = My.Resources.Resources.mas1
        Me.bt_anadir_habitual.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_anadir_habitual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_anadir_habitual.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_anadir_habitual.Location = New System.Drawing.Point(3, 65)
        Me.bt_anadir_habitual.Name = "bt_anadir_habitual"
        Me.bt_anadir_habitual.Size = New System.Drawing.Size(94, 56)
        Me.bt_anadir_habitual.TabIndex = 11
        Me.bt_anadir_habitual.Text = "Habituales"
        Me.bt_anadir_habitual.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_anadir_habitual.UseVisualStyleBackColor = True
        '
        'bt_quitar_proveedor
        '
        Me.bt_quitar_proveedor.BackgroundImage = My.Resources.Resources.menos1
        Me.bt_quitar_proveedor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_quitar_proveedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_quitar_proveedor.Location = New System.Drawing.Point(703, 65)
        Me.bt_quitar_proveedor.Name = "bt_quitar_proveedor"
        Me.bt_quitar_proveedor.Size = New System.Drawing.Size(94, 56)
        Me.bt_quitar_proveedor.TabIndex = 10
        Me.bt_quitar_proveedor.UseVisualStyleBackColor = True
        '
        'bt_enviar
        '
        Me.bt_enviar.BackgroundImage = My.Resources.Resources.enviar
        Me.bt_enviar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.tlp_estado_facturas.SetColumnSpan(Me.bt_enviar, 2)
        Me.bt_enviar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_enviar.Location = New System.Drawing.Point(803, 3)
        Me.bt_enviar.Name = "bt_enviar"
        Me.tlp_estado_facturas.SetRowSpan(Me.bt_enviar, 2)
        Me.bt_enviar.Size = New System.Drawing.Size(198, 118)
        Me.bt_enviar.TabIndex = 5
        Me.bt_enviar.UseVisualStyleBackColor = True
        '
        'tlp_casados
        '
        Me.tlp_casados.ColumnCount = 1
        Me.tlp_casados.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_casados.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_casados.Controls.Add(Me.bt_seleccionados, 0, 0)
        Me.tlp_casados.Controls.Add(Me.tb_seleccionados, 0, 1)
        Me.tlp_casados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_casados.Location = New System.Drawing.Point(603, 3)
        Me.tlp_casados.Name = "tlp_casados"
        Me.tlp_casados.RowCount = 2
        Me.tlp_casados.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_casados.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_casados.Size = New System.Drawing.Size(94, 56)
        Me.tlp_casados.TabIndex = 3
        '
        'bt_seleccionados
        '
        Me.bt_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_seleccionados.Location = New System.Drawing.Point(3, 3)
        Me.bt_seleccionados.Name = "bt_seleccionados"
        Me.bt_seleccionados.Size = New System.Drawing.Size(88, 22)
        Me.bt_seleccionados.TabIndex = 7
        Me.bt_seleccionados.Text = "Seleccionados"
        Me.bt_seleccionados.UseVisualStyleBackColor = True
        '
        'tb_seleccionados
        '
        Me.tb_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_seleccionados.Location = New System.Drawing.Point(3, 31)
        Me.tb_seleccionados.Name = "tb_seleccionados"
        Me.tb_seleccionados.Size = New System.Drawing.Size(88, 20)
        Me.tb_seleccionados.TabIndex = 1
        '
        'bt_anadir_proveedor
        '
        Me.bt_anadir_proveedor.BackgroundImage = My.Resources.Resources.mas1
        Me.bt_anadir_proveedor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_anadir_proveedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_anadir_proveedor.Location = New System.Drawing.Point(603, 65)
        Me.bt_anadir_proveedor.Name = "bt_anadir_proveedor"
        Me.bt_anadir_proveedor.Size = New System.Drawing.Size(94, 56)
        Me.bt_anadir_proveedor.TabIndex = 0
        Me.bt_anadir_proveedor.UseVisualStyleBackColor = True
        '
        'tlp_fecha_inicio
        '
        Me.tlp_fecha_inicio.ColumnCount = 1
        Me.tlp_fecha_inicio.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_fecha_inicio.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_fecha_inicio.Controls.Add(Me.lb_fecha_inicio, 0, 0)
        Me.tlp_fecha_inicio.Controls.Add(Me.dtp_desde, 0, 1)
        Me.tlp_fecha_inicio.Location = New System.Drawing.Point(103, 3)
        Me.tlp_fecha_inicio.Name = "tlp_fecha_inicio"
        Me.tlp_fecha_inicio.RowCount = 2
        Me.tlp_fecha_inicio.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_fecha_inicio.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_fecha_inicio.Size = New System.Drawing.Size(94, 49)
        Me.tlp_fecha_inicio.TabIndex = 1
        '
        'lb_fecha_inicio
        '
        Me.lb_fecha_inicio.AutoSize = True
        Me.lb_fecha_inicio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_fecha_inicio.Location = New System.Drawing.Point(3, 0)
        Me.lb_fecha_inicio.Name = "lb_fecha_inicio"
        Me.lb_fecha_inicio.Size = New System.Drawing.Size(88, 24)
        Me.lb_fecha_inicio.TabIndex = 0
        Me.lb_fecha_inicio.Text = "Fecha desde"
        Me.lb_fecha_inicio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dtp_desde
        '
        Me.dtp_desde.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtp_desde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtp_desde.Location = New System.Drawing.Point(3, 27)
        Me.dtp_desde.Name = "dtp_desde"
        Me.dtp_desde.Size = New System.Drawing.Size(88, 20)
        Me.dtp_desde.TabIndex = 8
        '
        'tlp_total_pagares
        '
        Me.tlp_total_pagares.ColumnCount = 1
        Me.tlp_total_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_total_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_total_pagares.Controls.Add(Me.bt_total_proveedores, 0, 0)
        Me.tlp_total_pagares.Controls.Add(Me.tb_total_proveedores, 0, 1)
        Me.tlp_total_pagares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_total_pagares.Location = New System.Drawing.Point(503, 3)
        Me.tlp_total_pagares.Name = "tlp_total_pagares"
        Me.tlp_total_pagares.RowCount = 2
        Me.tlp_total_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_total_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_total_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_total_pagares.Size = New System.Drawing.Size(94, 56)
        Me.tlp_total_pagares.TabIndex = 2
        '
        'bt_total_proveedores
        '
        Me.bt_total_proveedores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_total_proveedores.Location = New System.Drawing.Point(3, 3)
        Me.bt_total_proveedores.Name = "bt_total_proveedores"
        Me.bt_total_proveedores.Size = New System.Drawing.Size(88, 22)
        Me.bt_total_proveedores.TabIndex = 6
        Me.bt_total_proveedores.Text = "Proveedores"
        Me.bt_total_proveedores.UseVisualStyleBackColor = True
        '
        'tb_total_proveedores
        '
        Me.tb_total_proveedores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_total_proveedores.Location = New System.Drawing.Point(3, 31)
        Me.tb_total_proveedores.Name = "tb_total_proveedores"
        Me.tb_total_proveedores.Size = New System.Drawing.Size(88, 20)
        Me.tb_total_proveedores.TabIndex = 1
        '
        'gb_proveedores
        '
        Me.tlp_estado_facturas.SetColumnSpan(Me.gb_proveedores, 5)
        Me.gb_proveedores.Controls.Add(Me.dtg_proveedores)
        Me.gb_proveedores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_proveedores.Location = New System.Drawing.Point(3, 127)
        Me.gb_proveedores.Name = "gb_proveedores"
        Me.tlp_estado_facturas.SetRowSpan(Me.gb_proveedores, 5)
        Me.gb_proveedores.Size = New System.Drawing.Size(494, 304)
        Me.gb_proveedores.TabIndex = 8
        Me.gb_proveedores.TabStop = False
        Me.gb_proveedores.Text = "Proveedores"
        '
        'dtg_proveedores
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dtg_proveedores.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dtg_proveedores.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dtg_proveedores.DefaultCellStyle = DataGridViewCellStyle4
        Me.dtg_proveedores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtg_proveedores.Location = New System.Drawing.Point(3, 16)
        Me.dtg_proveedores.Name = "dtg_proveedores"
        Me.dtg_proveedores.Size = New System.Drawing.Size(488, 285)
        Me.dtg_proveedores.TabIndex = 6
        '
        'gb_proveedores_envio
        '
        Me.tlp_estado_facturas.SetColumnSpan(Me.gb_proveedores_envio, 5)
        Me.gb_proveedores_envio.Controls.Add(Me.dtg_proveedores_envio)
        Me.gb_proveedores_envio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_proveedores_envio.Location = New System.Drawing.Point(503, 127)
        Me.gb_proveedores_envio.Name = "gb_proveedores_envio"
        Me.tlp_estado_facturas.SetRowSpan(Me.gb_proveedores_envio, 5)
        Me.gb_proveedores_envio.Size = New System.Drawing.Size(498, 304)
        Me.gb_proveedores_envio.TabIndex = 9
        Me.gb_proveedores_envio.TabStop = False
        Me.gb_proveedores_envio.Text = "Proveedores a enviar estado de facturas"
        '
        'dtg_proveedores_envio
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dtg_proveedores_envio.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dtg_proveedores_envio.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dtg_proveedores_envio.DefaultCellStyle = DataGridViewCellStyle6
        Me.dtg_proveedores_envio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtg_proveedores_envio.Location = New System.Drawing.Point(3, 16)
        Me.dtg_proveedores_envio.Name = "dtg_proveedores_envio"
        Me.dtg_proveedores_envio.Size = New System.Drawing.Size(492, 285)
        Me.dtg_proveedores_envio.TabIndex = 7
        '
        'Estado_Facturas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1004, 686)
        Me.Controls.Add(Me.tlp_estado_facturas)
        Me.Name = "Estado_Facturas"
        Me.Text = "Estado_Facturas"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.tlp_estado_facturas.ResumeLayout(False)
        Me.gb_estado_facturas.ResumeLayout(False)
        CType(Me.dtg_estado_facturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlp_buscar.ResumeLayout(False)
        Me.tlp_buscar.PerformLayout()
        Me.tlp_casados.ResumeLayout(False)
        Me.tlp_casados.PerformLayout()
        Me.tlp_fecha_inicio.ResumeLayout(False)
        Me.tlp_fecha_inicio.PerformLayout()
        Me.tlp_total_pagares.ResumeLayout(False)
        Me.tlp_total_pagares.PerformLayout()
        Me.gb_proveedores.ResumeLayout(False)
        CType(Me.dtg_proveedores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb_proveedores_envio.ResumeLayout(False)
        CType(Me.dtg_proveedores_envio, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlp_estado_facturas As TableLayoutPanel
    Friend WithEvents bt_enviar As Button
    Friend WithEvents tlp_casados As TableLayoutPanel
    Friend WithEvents bt_seleccionados As Button
    Friend WithEvents tb_seleccionados As TextBox
    Friend WithEvents bt_anadir_proveedor As Button
    Friend WithEvents tlp_fecha_inicio As TableLayoutPanel
    Friend WithEvents lb_fecha_inicio As Label
    Friend WithEvents tlp_total_pagares As TableLayoutPanel
    Friend WithEvents bt_total_proveedores As Button
    Friend WithEvents tb_total_proveedores As TextBox
    Friend WithEvents dtg_proveedores As DataGridView
    Friend WithEvents dtg_proveedores_envio As DataGridView
    Friend WithEvents dtp_desde As DateTimePicker
    Friend WithEvents gb_proveedores As GroupBox
    Friend WithEvents gb_proveedores_envio As GroupBox
    Friend WithEvents bt_solo_habituales As Button
    Friend WithEvents bt_quitar_habitual As Button
    Friend WithEvents tlp_buscar As TableLayoutPanel
    Friend WithEvents bt_buscar As Button
    Friend WithEvents tb_buscar As TextBox
    Friend WithEvents bt_anadir_habitual As Button
    Friend WithEvents bt_quitar_proveedor As Button
    Friend WithEvents gb_estado_facturas As GroupBox
    Friend WithEvents dtg_estado_facturas As DataGridView
    Friend WithEvents bt_nuevo_proveedor As Button
    Friend WithEvents bt_cambiar_correo As Button


    Friend WithEvents bt_todos_ninguno As Button
    Friend WithEvents bt_limpiar_estado_facturas As Button
End Class
