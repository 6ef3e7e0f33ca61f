<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Remesas_Pagares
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
        Me.tlp_remesas_pagares = New System.Windows.Forms.TableLayoutPanel()
        Me.tlp_pagare_transferencia = New System.Windows.Forms.TableLayoutPanel()
        Me.rb_confirming = New System.Windows.Forms.RadioButton()
        Me.rb_transferencia = New System.Windows.Forms.RadioButton()
        Me.rb_pagare = New System.Windows.Forms.RadioButton()
        Me.bt_todos_ninguno = New System.Windows.Forms.Button()
        Me.bt_limpiar_envio_pagares = New System.Windows.Forms.Button()
        Me.bt_proveedores_pagares = New System.Windows.Forms.Button()
        Me.bt_quitar_proveedor = New System.Windows.Forms.Button()
        Me.bt_anadir_proveedor = New System.Windows.Forms.Button()
        Me.bt_cambiar_correo = New System.Windows.Forms.Button()
        Me.bt_nuevo_proveedor = New System.Windows.Forms.Button()
        Me.gb_pagares = New System.Windows.Forms.GroupBox()
        Me.dtg_pagares = New System.Windows.Forms.DataGridView()
        Me.gb_proveedores = New System.Windows.Forms.GroupBox()
        Me.dtg_proveedores = New System.Windows.Forms.DataGridView()
        Me.gb_proveedores_envio = New System.Windows.Forms.GroupBox()
        Me.dtg_proveedores_envio = New System.Windows.Forms.DataGridView()
        Me.bt_enviar = New System.Windows.Forms.Button()
        Me.bt_filtro_pagares_sage = New System.Windows.Forms.Button()
        Me.gb_filtro_vencimiento = New System.Windows.Forms.GroupBox()
        Me.ck_filtro_vencimiento = New System.Windows.Forms.CheckBox()
        Me.tlp_valor_inicial = New System.Windows.Forms.TableLayoutPanel()
        Me.tlp_remesas_pagares.SuspendLayout()
        Me.tlp_pagare_transferencia.SuspendLayout()
        Me.gb_pagares.SuspendLayout()
        CType(Me.dtg_pagares, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb_proveedores.SuspendLayout()
        CType(Me.dtg_proveedores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb_proveedores_envio.SuspendLayout()
        CType(Me.dtg_proveedores_envio, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlp_remesas_pagares
        '
        Me.tlp_remesas_pagares.BackgroundImage = My.Resources.Resources.logo_solvirel
        Me.tlp_remesas_pagares.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tlp_remesas_pagares.ColumnCount = 10
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_remesas_pagares.Controls.Add(Me.tlp_pagare_transferencia, 0, 1)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_todos_ninguno, 2, 0)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_limpiar_envio_pagares, 7, 1)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_proveedores_pagares, 2, 1)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_quitar_proveedor, 6, 1)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_anadir_proveedor, 5, 1)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_cambiar_correo, 4, 1)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_nuevo_proveedor, 3, 1)
        Me.tlp_remesas_pagares.Controls.Add(Me.gb_pagares, 0, 7)
        Me.tlp_remesas_pagares.Controls.Add(Me.gb_proveedores, 0, 2)
        Me.tlp_remesas_pagares.Controls.Add(Me.gb_proveedores_envio, 5, 2)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_enviar, 8, 0)
        Me.tlp_remesas_pagares.Controls.Add(Me.bt_filtro_pagares_sage, 1, 1)
        Me.tlp_remesas_pagares.Controls.Add(Me.gb_filtro_vencimiento, 5, 0)
        Me.tlp_remesas_pagares.Controls.Add(Me.ck_filtro_vencimiento, 4, 0)
        Me.tlp_remesas_pagares.Controls.Add(Me.tlp_valor_inicial, 1, 0)
        Me.tlp_remesas_pagares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_remesas_pagares.Location = New System.Drawing.Point(0, 0)
        Me.tlp_remesas_pagares.Name = "tlp_remesas_pagares"
        Me.tlp_remesas_pagares.RowCount = 11
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 9.090908!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_remesas_pagares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_remesas_pagares.Size = New System.Drawing.Size(1407, 681)
        Me.tlp_remesas_pagares.TabIndex = 0
        '
        'tlp_pagare_transferencia
        '
        Me.tlp_pagare_transferencia.ColumnCount = 1
        Me.tlp_pagare_transferencia.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_pagare_transferencia.Controls.Add(Me.rb_confirming, 0, 2)
        Me.tlp_pagare_transferencia.Controls.Add(Me.rb_transferencia, 0, 1)
        Me.tlp_pagare_transferencia.Controls.Add(Me.rb_pagare, 0, 0)
        Me.tlp_pagare_transferencia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_pagare_transferencia.Location = New System.Drawing.Point(3, 64)
        Me.tlp_pagare_transferencia.Name = "tlp_pagare_transferencia"
        Me.tlp_pagare_transferencia.RowCount = 3
        Me.tlp_pagare_transferencia.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_pagare_transferencia.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.tlp_pagare_transferencia.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.tlp_pagare_transferencia.Size = New System.Drawing.Size(134, 55)
        Me.tlp_pagare_transferencia.TabIndex = 28
        '
        'rb_confirming
        '
        Me.rb_confirming.AutoSize = True
        Me.rb_confirming.Location = New System.Drawing.Point(3, 39)
        Me.rb_confirming.Name = "rb_confirming"
        Me.rb_confirming.Size = New System.Drawing.Size(74, 13)
        Me.rb_confirming.TabIndex = 31
        Me.rb_confirming.TabStop = True
        Me.rb_confirming.Tag = "2"
        Me.rb_confirming.Text = "Confirming"
        Me.rb_confirming.UseVisualStyleBackColor = True
        '
        'rb_transferencia
        '
        Me.rb_transferencia.AutoSize = True
        Me.rb_transferencia.Location = New System.Drawing.Point(3, 21)
        Me.rb_transferencia.Name = "rb_transferencia"
        Me.rb_transferencia.Size = New System.Drawing.Size(90, 12)
        Me.rb_transferencia.TabIndex = 30
        Me.rb_transferencia.TabStop = True
        Me.rb_transferencia.Tag = "1"
        Me.rb_transferencia.Text = "Transferencia"
        Me.rb_transferencia.UseVisualStyleBackColor = True
        '
        'rb_pagare
        '
        Me.rb_pagare.AutoSize = True
        Me.rb_pagare.Location = New System.Drawing.Point(3, 3)
        Me.rb_pagare.Name = "rb_pagare"
        Me.rb_pagare.Size = New System.Drawing.Size(59, 12)
        Me.rb_pagare.TabIndex = 29
        Me.rb_pagare.TabStop = True
        Me.rb_pagare.Tag = "0"
        Me.rb_pagare.Text = "Pagaré"
        Me.rb_pagare.UseVisualStyleBackColor = True
        '
        'bt_todos_ninguno
        '
        Me.bt_todos_ninguno.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_todos_ninguno.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_todos_ninguno.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_todos_ninguno.Location = New System.Drawing.Point(283, 3)
        Me.bt_todos_ninguno.Name = "bt_todos_ninguno"
        Me.bt_todos_ninguno.Size = New System.Drawing.Size(134, 55)
        Me.bt_todos_ninguno.TabIndex = 25
        Me.bt_todos_ninguno.Tag = "1"
        Me.bt_todos_ninguno.Text = "Desmarcar"
        Me.bt_todos_ninguno.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_todos_ninguno.UseVisualStyleBackColor = True
        '
        'bt_limpiar_envio_pagares
        '
        Me.bt_limpiar_envio_pagares.BackgroundImage = My.Resources.Resources.limpiar
        Me.bt_limpiar_envio_pagares.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_limpiar_envio_pagares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_limpiar_envio_pagares.Location = New System.Drawing.Point(983, 64)
        Me.bt_limpiar_envio_pagares.Name = "bt_limpiar_envio_pagares"
        Me.bt_limpiar_envio_pagares.Size = New System.Drawing.Size(134, 55)
        Me.bt_limpiar_envio_pagares.TabIndex = 24
        Me.bt_limpiar_envio_pagares.UseVisualStyleBackColor = True
        '
        'bt_proveedores_pagares
        '
        Me.bt_proveedores_pagares.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_proveedores_pagares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_proveedores_pagares.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_proveedores_pagares.Location = New System.Drawing.Point(283, 64)
        Me.bt_proveedores_pagares.Name = "bt_proveedores_pagares"
        Me.bt_proveedores_pagares.Size = New System.Drawing.Size(134, 55)
        Me.bt_proveedores_pagares.TabIndex = 23
        Me.bt_proveedores_pagares.Text = "Extraer Proveedores"
        Me.bt_proveedores_pagares.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_proveedores_pagares.UseVisualStyleBackColor = True
        '
        'bt_quitar_proveedor
        '
        Me.bt_quitar_proveedor.BackgroundImage = My.Resources.Resources.menos1
        Me.bt_quitar_proveedor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_quitar_proveedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_quitar_proveedor.Location = New System.Drawing.Point(843, 64)
        Me.bt_quitar_proveedor.Name = "bt_quitar_proveedor"
        Me.bt_quitar_proveedor.Size = New System.Drawing.Size(134, 55)
        Me.bt_quitar_proveedor.TabIndex = 22
        Me.bt_quitar_proveedor.UseVisualStyleBackColor = True
        '
        'bt_anadir_proveedor
        '
        Me.bt_anadir_proveedor.BackgroundImage = My.Resources.Resources.mas1
        Me.bt_anadir_proveedor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_anadir_proveedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_anadir_proveedor.Location = New System.Drawing.Point(703, 64)
        Me.bt_anadir_proveedor.Name = "bt_anadir_proveedor"
        Me.bt_anadir_proveedor.Size = New System.Drawing.Size(134, 55)
        Me.bt_anadir_proveedor.TabIndex = 21
        Me.bt_anadir_proveedor.UseVisualStyleBackColor = True
        '
        'bt_cambiar_correo
        '
        Me.bt_cambiar_correo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_cambiar_correo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_cambiar_correo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_cambiar_correo.Location = New System.Drawing.Point(563, 64)
        Me.bt_cambiar_correo.Name = "bt_cambiar_correo"
        Me.bt_cambiar_correo.Size = New System.Drawing.Size(134, 55)
        Me.bt_cambiar_correo.TabIndex = 20
        Me.bt_cambiar_correo.Text = "Modificar Email"
        Me.bt_cambiar_correo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_cambiar_correo.UseVisualStyleBackColor = True
        '
        'bt_nuevo_proveedor
        '
        Me.bt_nuevo_proveedor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_nuevo_proveedor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_nuevo_proveedor.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bt_nuevo_proveedor.Location = New System.Drawing.Point(423, 64)
        Me.bt_nuevo_proveedor.Name = "bt_nuevo_proveedor"
        Me.bt_nuevo_proveedor.Size = New System.Drawing.Size(134, 55)
        Me.bt_nuevo_proveedor.TabIndex = 19
        Me.bt_nuevo_proveedor.Text = "Nuevo Proveedor"
        Me.bt_nuevo_proveedor.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.bt_nuevo_proveedor.UseVisualStyleBackColor = True
        '
        'gb_pagares
        '
        Me.tlp_remesas_pagares.SetColumnSpan(Me.gb_pagares, 10)
        Me.gb_pagares.Controls.Add(Me.dtg_pagares)
        Me.gb_pagares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_pagares.Location = New System.Drawing.Point(3, 430)
        Me.gb_pagares.Name = "gb_pagares"
        Me.tlp_remesas_pagares.SetRowSpan(Me.gb_pagares, 4)
        Me.gb_pagares.Size = New System.Drawing.Size(1401, 248)
        Me.gb_pagares.TabIndex = 18
        Me.gb_pagares.TabStop = False
        Me.gb_pagares.Text = "Pagarés/transferencias/confirming del proveedor seleccionado desde el número indi" & _
    "cado"
        '
        'dtg_pagares
        '
        Me.dtg_pagares.AllowUserToAddRows = False
        Me.dtg_pagares.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtg_pagares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtg_pagares.Location = New System.Drawing.Point(3, 16)
        Me.dtg_pagares.Name = "dtg_pagares"
        Me.dtg_pagares.Size = New System.Drawing.Size(1395, 229)
        Me.dtg_pagares.TabIndex = 6
        '
        'gb_proveedores
        '
        Me.tlp_remesas_pagares.SetColumnSpan(Me.gb_proveedores, 5)
        Me.gb_proveedores.Controls.Add(Me.dtg_proveedores)
        Me.gb_proveedores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_proveedores.Location = New System.Drawing.Point(3, 125)
        Me.gb_proveedores.Name = "gb_proveedores"
        Me.tlp_remesas_pagares.SetRowSpan(Me.gb_proveedores, 5)
        Me.gb_proveedores.Size = New System.Drawing.Size(694, 299)
        Me.gb_proveedores.TabIndex = 16
        Me.gb_proveedores.TabStop = False
        Me.gb_proveedores.Text = "Proveedores"
        '
        'dtg_proveedores
        '
        Me.dtg_proveedores.AllowUserToAddRows = False
        Me.dtg_proveedores.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtg_proveedores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtg_proveedores.Location = New System.Drawing.Point(3, 16)
        Me.dtg_proveedores.Name = "dtg_proveedores"
        Me.dtg_proveedores.Size = New System.Drawing.Size(688, 280)
        Me.dtg_proveedores.TabIndex = 6
        '
        'gb_proveedores_envio
        '
        Me.tlp_remesas_pagares.SetColumnSpan(Me.gb_proveedores_envio, 5)
        Me.gb_proveedores_envio.Controls.Add(Me.dtg_proveedores_envio)
        Me.gb_proveedores_envio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_proveedores_envio.Location = New System.Drawing.Point(703, 125)
        Me.gb_proveedores_envio.Name = "gb_proveedores_envio"
        Me.tlp_remesas_pagares.SetRowSpan(Me.gb_proveedores_envio, 5)
        Me.gb_proveedores_envio.Size = New System.Drawing.Size(701, 299)
        Me.gb_proveedores_envio.TabIndex = 17
        Me.gb_proveedores_envio.TabStop = False
        Me.gb_proveedores_envio.Text = "Proveedores a enviar pagarés/transferencias"
        '
        'dtg_proveedores_envio
        '
        Me.dtg_proveedores_envio.AllowUserToAddRows = False
        Me.dtg_proveedores_envio.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtg_proveedores_envio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtg_proveedores_envio.Location = New System.Drawing.Point(3, 16)
        Me.dtg_proveedores_envio.Name = "dtg_proveedores_envio"
        Me.dtg_proveedores_envio.Size = New System.Drawing.Size(695, 280)
        Me.dtg_proveedores_envio.TabIndex = 7
        '
        'bt_enviar
        '
        Me.bt_enviar.BackgroundImage = My.Resources.Resources.enviar
        Me.bt_enviar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.tlp_remesas_pagares.SetColumnSpan(Me.bt_enviar, 2)
        Me.bt_enviar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_enviar.Location = New System.Drawing.Point(1123, 3)
        Me.bt_enviar.Name = "bt_enviar"
        Me.tlp_remesas_pagares.SetRowSpan(Me.bt_enviar, 2)
        Me.bt_enviar.Size = New System.Drawing.Size(281, 116)
        Me.bt_enviar.TabIndex = 5
        Me.bt_enviar.UseVisualStyleBackColor = True
        '
        'bt_filtro_pagares_sage
        '
        Me.bt_filtro_pagares_sage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_filtro_pagares_sage.Location = New System.Drawing.Point(143, 64)
        Me.bt_filtro_pagares_sage.Name = "bt_filtro_pagares_sage"
        Me.bt_filtro_pagares_sage.Size = New System.Drawing.Size(134, 55)
        Me.bt_filtro_pagares_sage.TabIndex = 0
        Me.bt_filtro_pagares_sage.Text = "Filtrar Pagarés/transferencias Contabilidad"
        Me.bt_filtro_pagares_sage.UseVisualStyleBackColor = True
        '
        'gb_filtro_vencimiento
        '
        Me.tlp_remesas_pagares.SetColumnSpan(Me.gb_filtro_vencimiento, 3)
        Me.gb_filtro_vencimiento.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_filtro_vencimiento.Location = New System.Drawing.Point(700, 0)
        Me.gb_filtro_vencimiento.Margin = New System.Windows.Forms.Padding(0)
        Me.gb_filtro_vencimiento.Name = "gb_filtro_vencimiento"
        Me.gb_filtro_vencimiento.Size = New System.Drawing.Size(420, 61)
        Me.gb_filtro_vencimiento.TabIndex = 26
        Me.gb_filtro_vencimiento.TabStop = False
        Me.gb_filtro_vencimiento.Text = "Filtro Vencimientos"
        Me.gb_filtro_vencimiento.Visible = False
        '
        'ck_filtro_vencimiento
        '
        Me.ck_filtro_vencimiento.AutoSize = True
        Me.ck_filtro_vencimiento.Location = New System.Drawing.Point(563, 3)
        Me.ck_filtro_vencimiento.Name = "ck_filtro_vencimiento"
        Me.ck_filtro_vencimiento.Size = New System.Drawing.Size(116, 17)
        Me.ck_filtro_vencimiento.TabIndex = 27
        Me.ck_filtro_vencimiento.Text = "Filtrar vencimientos"
        Me.ck_filtro_vencimiento.UseVisualStyleBackColor = True
        '
        'tlp_valor_inicial
        '
        Me.tlp_valor_inicial.ColumnCount = 1
        Me.tlp_valor_inicial.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_valor_inicial.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_valor_inicial.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_valor_inicial.Location = New System.Drawing.Point(143, 3)
        Me.tlp_valor_inicial.Name = "tlp_valor_inicial"
        Me.tlp_valor_inicial.RowCount = 2
        Me.tlp_valor_inicial.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_valor_inicial.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_valor_inicial.Size = New System.Drawing.Size(134, 55)
        Me.tlp_valor_inicial.TabIndex = 1
        '
        'Remesas_Pagares
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1407, 681)
        Me.Controls.Add(Me.tlp_remesas_pagares)
        Me.Name = "Remesas_Pagares"
        Me.Text = "Remesas_Pagares"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.tlp_remesas_pagares.ResumeLayout(False)
        Me.tlp_remesas_pagares.PerformLayout()
        Me.tlp_pagare_transferencia.ResumeLayout(False)
        Me.tlp_pagare_transferencia.PerformLayout()
        Me.gb_pagares.ResumeLayout(False)
        CType(Me.dtg_pagares, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb_proveedores.ResumeLayout(False)
        CType(Me.dtg_proveedores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb_proveedores_envio.ResumeLayout(False)
        CType(Me.dtg_proveedores_envio, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlp_remesas_pagares As TableLayoutPanel
    Friend WithEvents bt_enviar As Button
    Friend WithEvents gb_pagares As GroupBox
    Friend WithEvents dtg_pagares As DataGridView
    Friend WithEvents gb_proveedores As GroupBox
    Friend WithEvents dtg_proveedores As DataGridView
    Friend WithEvents gb_proveedores_envio As GroupBox
    Friend WithEvents dtg_proveedores_envio As DataGridView
    Friend WithEvents bt_cambiar_correo As Button
    Friend WithEvents bt_nuevo_proveedor As Button
    Friend WithEvents bt_quitar_proveedor As Button
    Friend WithEvents bt_anadir_proveedor As Button
    Friend WithEvents bt_proveedores_pagares As Button
    Friend WithEvents bt_filtro_pagares_sage As Button
    Friend WithEvents bt_limpiar_envio_pagares As Button
    Friend WithEvents bt_todos_ninguno As Button
    Friend WithEvents gb_filtro_vencimiento As GroupBox
    Friend WithEvents ck_filtro_vencimiento As CheckBox
    Friend WithEvents tlp_pagare_transferencia As TableLayoutPanel
    Friend WithEvents rb_transferencia As RadioButton
    Friend WithEvents rb_pagare As RadioButton
    Friend WithEvents tlp_valor_inicial As TableLayoutPanel
    Friend WithEvents rb_confirming As RadioButton
End Class
