<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Mail_Files
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.tlp_mail_files = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_usuarios = New System.Windows.Forms.Button()
        Me.bt_workflow = New System.Windows.Forms.Button()
        Me.bt_estado_facturas = New System.Windows.Forms.Button()
        Me.bt_general_index = New System.Windows.Forms.Button()
        Me.bt_pagares = New System.Windows.Forms.Button()
        Me.bt_devolver_factura = New System.Windows.Forms.Button()
        Me.bt_carga_manual = New System.Windows.Forms.Button()
        Me.tlp_cuenta_mail = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_seleccionar_cuenta_mail = New System.Windows.Forms.Button()
        Me.cb_cuenta_mail = New System.Windows.Forms.ComboBox()
        Me.bt_previsualizar = New System.Windows.Forms.Button()
        Me.tlp_password = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_cambiar_pass = New System.Windows.Forms.Button()
        Me.bt_new_pass = New System.Windows.Forms.Button()
        Me.tb_new_pass = New System.Windows.Forms.TextBox()
        Me.gb_email = New System.Windows.Forms.GroupBox()
        Me.tlp_email = New System.Windows.Forms.TableLayoutPanel()
        Me.dtg_email = New System.Windows.Forms.DataGridView()
        Me.tlp_encabezado_mail = New System.Windows.Forms.TableLayoutPanel()
        Me.tlp_email_seleccionados = New System.Windows.Forms.TableLayoutPanel()
        Me.tb_email_seleccionados = New System.Windows.Forms.TextBox()
        Me.lb_Email_seleccionados = New System.Windows.Forms.Label()
        Me.tlp_contadores = New System.Windows.Forms.TableLayoutPanel()
        Me.tb_contador_email = New System.Windows.Forms.TextBox()
        Me.lb_contador_email = New System.Windows.Forms.Label()
        Me.bt_descarga_seleccionados = New System.Windows.Forms.Button()
        Me.bt_consultar_email = New System.Windows.Forms.Button()
        Me.gb_fichereos = New System.Windows.Forms.GroupBox()
        Me.tlp_files = New System.Windows.Forms.TableLayoutPanel()
        Me.tlp_encabezado_files = New System.Windows.Forms.TableLayoutPanel()
        Me.tlp_ficheros_seleccionados = New System.Windows.Forms.TableLayoutPanel()
        Me.tb_ficheros_seleccionados = New System.Windows.Forms.TextBox()
        Me.lb_ficheros_seleccionados = New System.Windows.Forms.Label()
        Me.tlp_contador_ficheros = New System.Windows.Forms.TableLayoutPanel()
        Me.tb_ficheros_para_descargar = New System.Windows.Forms.TextBox()
        Me.lb_ficheros_para_descargar = New System.Windows.Forms.Label()
        Me.dtg_ficheros = New System.Windows.Forms.DataGridView()
        Me.Gb_visor = New System.Windows.Forms.GroupBox()
        Me.gb_buscador = New System.Windows.Forms.GroupBox()
        Me.tlp_buscador = New System.Windows.Forms.TableLayoutPanel()
        Me.dtp_f_descarga = New System.Windows.Forms.DateTimePicker()
        Me.lb_f_descarga = New System.Windows.Forms.Label()
        Me.lb_f_mail = New System.Windows.Forms.Label()
        Me.lb_acounting = New System.Windows.Forms.Label()
        Me.lb_filename = New System.Windows.Forms.Label()
        Me.lb_from = New System.Windows.Forms.Label()
        Me.dtp_f_mail = New System.Windows.Forms.DateTimePicker()
        Me.lbx_datos = New System.Windows.Forms.ListBox()
        Me.tb_from = New System.Windows.Forms.TextBox()
        Me.tb_nombrefichero = New System.Windows.Forms.TextBox()
        Me.tb_acountingdocument = New System.Windows.Forms.TextBox()
        Me.tlp_botones = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_filtrar = New System.Windows.Forms.Button()
        Me.bt_limpiar = New System.Windows.Forms.Button()
        Me.bt_matching = New System.Windows.Forms.Button()
        Me.tlp_mail_files.SuspendLayout()
        Me.tlp_cuenta_mail.SuspendLayout()
        Me.tlp_password.SuspendLayout()
        Me.gb_email.SuspendLayout()
        Me.tlp_email.SuspendLayout()
        CType(Me.dtg_email, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlp_encabezado_mail.SuspendLayout()
        Me.tlp_email_seleccionados.SuspendLayout()
        Me.tlp_contadores.SuspendLayout()
        Me.gb_fichereos.SuspendLayout()
        Me.tlp_files.SuspendLayout()
        Me.tlp_encabezado_files.SuspendLayout()
        Me.tlp_ficheros_seleccionados.SuspendLayout()
        Me.tlp_contador_ficheros.SuspendLayout()
        CType(Me.dtg_ficheros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gb_buscador.SuspendLayout()
        Me.tlp_buscador.SuspendLayout()
        Me.tlp_botones.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlp_mail_files
        '
        Me.tlp_mail_files.BackgroundImage = My.Resources.Resources.logo_solvirel
        Me.tlp_mail_files.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.tlp_mail_files.ColumnCount = 10
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.Controls.Add(Me.bt_usuarios, 9, 0)
        Me.tlp_mail_files.Controls.Add(Me.bt_workflow, 8, 0)
        Me.tlp_mail_files.Controls.Add(Me.bt_estado_facturas, 4, 0)
        Me.tlp_mail_files.Controls.Add(Me.bt_general_index, 3, 0)
        Me.tlp_mail_files.Controls.Add(Me.bt_pagares, 3, 1)
        Me.tlp_mail_files.Controls.Add(Me.bt_devolver_factura, 2, 1)
        Me.tlp_mail_files.Controls.Add(Me.bt_carga_manual, 0, 1)
        Me.tlp_mail_files.Controls.Add(Me.tlp_cuenta_mail, 1, 0)
        Me.tlp_mail_files.Controls.Add(Me.bt_previsualizar, 1, 1)
        Me.tlp_mail_files.Controls.Add(Me.tlp_password, 2, 0)
        Me.tlp_mail_files.Controls.Add(Me.gb_email, 0, 2)
        Me.tlp_mail_files.Controls.Add(Me.gb_fichereos, 0, 6)
        Me.tlp_mail_files.Controls.Add(Me.Gb_visor, 5, 2)
        Me.tlp_mail_files.Controls.Add(Me.gb_buscador, 5, 0)
        Me.tlp_mail_files.Controls.Add(Me.bt_matching, 4, 1)
        Me.tlp_mail_files.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_mail_files.Location = New System.Drawing.Point(0, 0)
        Me.tlp_mail_files.Name = "tlp_mail_files"
        Me.tlp_mail_files.RowCount = 10
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_mail_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlp_mail_files.Size = New System.Drawing.Size(1277, 623)
        Me.tlp_mail_files.TabIndex = 1
        '
        'bt_usuarios
        '
        Me.bt_usuarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_usuarios.Location = New System.Drawing.Point(1146, 3)
        Me.bt_usuarios.Name = "bt_usuarios"
        Me.bt_usuarios.Size = New System.Drawing.Size(128, 56)
        Me.bt_usuarios.TabIndex = 19
        Me.bt_usuarios.Text = "Reclamación Facturas Compradores"
        Me.bt_usuarios.UseVisualStyleBackColor = True
        '
        'bt_workflow
        '
        Me.bt_workflow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_workflow.Location = New System.Drawing.Point(1019, 3)
        Me.bt_workflow.Name = "bt_workflow"
        Me.bt_workflow.Size = New System.Drawing.Size(121, 56)
        Me.bt_workflow.TabIndex = 18
        Me.bt_workflow.Text = "WorkFlow"
        Me.bt_workflow.UseVisualStyleBackColor = True
        '
        'bt_estado_facturas
        '
        Me.bt_estado_facturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_estado_facturas.Location = New System.Drawing.Point(511, 3)
        Me.bt_estado_facturas.Name = "bt_estado_facturas"
        Me.bt_estado_facturas.Size = New System.Drawing.Size(121, 56)
        Me.bt_estado_facturas.TabIndex = 16
        Me.bt_estado_facturas.Text = "Estado Facturas"
        Me.bt_estado_facturas.UseVisualStyleBackColor = True
        '
        'bt_general_index
        '
        Me.bt_general_index.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_general_index.Location = New System.Drawing.Point(384, 3)
        Me.bt_general_index.Name = "bt_general_index"
        Me.bt_general_index.Size = New System.Drawing.Size(121, 56)
        Me.bt_general_index.TabIndex = 13
        Me.bt_general_index.Text = "Actualizar General Index"
        Me.bt_general_index.UseVisualStyleBackColor = True
        '
        'bt_pagares
        '
        Me.bt_pagares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_pagares.Location = New System.Drawing.Point(384, 65)
        Me.bt_pagares.Name = "bt_pagares"
        Me.bt_pagares.Size = New System.Drawing.Size(121, 56)
        Me.bt_pagares.TabIndex = 15
        Me.bt_pagares.Text = "Remesas de Pagarés"
        Me.bt_pagares.UseVisualStyleBackColor = True
        '
        'bt_devolver_factura
        '
        Me.bt_devolver_factura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_devolver_factura.Location = New System.Drawing.Point(257, 65)
        Me.bt_devolver_factura.Name = "bt_devolver_factura"
        Me.bt_devolver_factura.Size = New System.Drawing.Size(121, 56)
        Me.bt_devolver_factura.TabIndex = 12
        Me.bt_devolver_factura.Text = "Devolver Factura"
        Me.bt_devolver_factura.UseVisualStyleBackColor = True
        '
        'bt_carga_manual
        '
        Me.bt_carga_manual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_carga_manual.Location = New System.Drawing.Point(3, 65)
        Me.bt_carga_manual.Name = "bt_carga_manual"
        Me.bt_carga_manual.Size = New System.Drawing.Size(121, 56)
        Me.bt_carga_manual.TabIndex = 11
        Me.bt_carga_manual.Text = "Modificar Correo Origen"
        Me.bt_carga_manual.UseVisualStyleBackColor = True
        '
        'tlp_cuenta_mail
        '
        Me.tlp_cuenta_mail.ColumnCount = 2
        Me.tlp_cuenta_mail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_cuenta_mail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_cuenta_mail.Controls.Add(Me.bt_seleccionar_cuenta_mail, 0, 0)
        Me.tlp_cuenta_mail.Controls.Add(Me.cb_cuenta_mail, 0, 1)
        Me.tlp_cuenta_mail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_cuenta_mail.Location = New System.Drawing.Point(130, 3)
        Me.tlp_cuenta_mail.Name = "tlp_cuenta_mail"
        Me.tlp_cuenta_mail.RowCount = 2
        Me.tlp_cuenta_mail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_cuenta_mail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_cuenta_mail.Size = New System.Drawing.Size(121, 56)
        Me.tlp_cuenta_mail.TabIndex = 10
        '
        'bt_seleccionar_cuenta_mail
        '
        Me.bt_seleccionar_cuenta_mail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_seleccionar_cuenta_mail.Location = New System.Drawing.Point(3, 3)
        Me.bt_seleccionar_cuenta_mail.Name = "bt_seleccionar_cuenta_mail"
        Me.bt_seleccionar_cuenta_mail.Size = New System.Drawing.Size(54, 22)
        Me.bt_seleccionar_cuenta_mail.TabIndex = 0
        Me.bt_seleccionar_cuenta_mail.Text = "Cuenta de correo"
        Me.bt_seleccionar_cuenta_mail.UseVisualStyleBackColor = True
        '
        'cb_cuenta_mail
        '
        Me.tlp_cuenta_mail.SetColumnSpan(Me.cb_cuenta_mail, 2)
        Me.cb_cuenta_mail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cb_cuenta_mail.FormattingEnabled = True
        Me.cb_cuenta_mail.Location = New System.Drawing.Point(3, 31)
        Me.cb_cuenta_mail.Name = "cb_cuenta_mail"
        Me.cb_cuenta_mail.Size = New System.Drawing.Size(115, 21)
        Me.cb_cuenta_mail.TabIndex = 1
        '
        'bt_previsualizar
        '
        Me.bt_previsualizar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_previsualizar.Location = New System.Drawing.Point(130, 65)
        Me.bt_previsualizar.Name = "bt_previsualizar"
        Me.bt_previsualizar.Size = New System.Drawing.Size(121, 56)
        Me.bt_previsualizar.TabIndex = 3
        Me.bt_previsualizar.Text = "Previsualizar Pendientes"
        Me.bt_previsualizar.UseVisualStyleBackColor = True
        '
        'tlp_password
        '
        Me.tlp_password.ColumnCount = 2
        Me.tlp_password.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_password.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_password.Controls.Add(Me.bt_cambiar_pass, 0, 0)
        Me.tlp_password.Controls.Add(Me.bt_new_pass, 1, 1)
        Me.tlp_password.Controls.Add(Me.tb_new_pass, 0, 1)
        Me.tlp_password.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_password.Location = New System.Drawing.Point(257, 3)
        Me.tlp_password.Name = "tlp_password"
        Me.tlp_password.RowCount = 2
        Me.tlp_password.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_password.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_password.Size = New System.Drawing.Size(121, 56)
        Me.tlp_password.TabIndex = 5
        Me.tlp_password.Visible = False
        '
        'bt_cambiar_pass
        '
        Me.bt_cambiar_pass.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_cambiar_pass.Location = New System.Drawing.Point(3, 3)
        Me.bt_cambiar_pass.Name = "bt_cambiar_pass"
        Me.bt_cambiar_pass.Size = New System.Drawing.Size(54, 22)
        Me.bt_cambiar_pass.TabIndex = 0
        Me.bt_cambiar_pass.Text = "Actualizar Password"
        Me.bt_cambiar_pass.UseVisualStyleBackColor = True
        '
        'bt_new_pass
        '
        Me.bt_new_pass.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_new_pass.Location = New System.Drawing.Point(63, 31)
        Me.bt_new_pass.Name = "bt_new_pass"
        Me.bt_new_pass.Size = New System.Drawing.Size(55, 22)
        Me.bt_new_pass.TabIndex = 1
        Me.bt_new_pass.Text = "Cambiar"
        Me.bt_new_pass.UseVisualStyleBackColor = True
        Me.bt_new_pass.Visible = False
        '
        'tb_new_pass
        '
        Me.tb_new_pass.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_new_pass.Location = New System.Drawing.Point(3, 31)
        Me.tb_new_pass.Name = "tb_new_pass"
        Me.tb_new_pass.Size = New System.Drawing.Size(54, 20)
        Me.tb_new_pass.TabIndex = 2
        Me.tb_new_pass.Visible = False
        '
        'gb_email
        '
        Me.tlp_mail_files.SetColumnSpan(Me.gb_email, 5)
        Me.gb_email.Controls.Add(Me.tlp_email)
        Me.gb_email.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_email.Location = New System.Drawing.Point(3, 127)
        Me.gb_email.Name = "gb_email"
        Me.tlp_mail_files.SetRowSpan(Me.gb_email, 4)
        Me.gb_email.Size = New System.Drawing.Size(629, 242)
        Me.gb_email.TabIndex = 6
        Me.gb_email.TabStop = False
        Me.gb_email.Text = "E-mails pendientes de descargar"
        '
        'tlp_email
        '
        Me.tlp_email.ColumnCount = 1
        Me.tlp_email.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_email.Controls.Add(Me.dtg_email, 0, 1)
        Me.tlp_email.Controls.Add(Me.tlp_encabezado_mail, 0, 0)
        Me.tlp_email.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_email.Location = New System.Drawing.Point(3, 16)
        Me.tlp_email.Name = "tlp_email"
        Me.tlp_email.RowCount = 2
        Me.tlp_email.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlp_email.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_email.Size = New System.Drawing.Size(623, 223)
        Me.tlp_email.TabIndex = 0
        '
        'dtg_email
        '
        Me.dtg_email.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtg_email.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtg_email.Location = New System.Drawing.Point(3, 53)
        Me.dtg_email.Name = "dtg_email"
        Me.dtg_email.Size = New System.Drawing.Size(617, 167)
        Me.dtg_email.TabIndex = 1
        '
        'tlp_encabezado_mail
        '
        Me.tlp_encabezado_mail.ColumnCount = 5
        Me.tlp_encabezado_mail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_mail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_mail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_mail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_mail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_mail.Controls.Add(Me.tlp_email_seleccionados, 2, 0)
        Me.tlp_encabezado_mail.Controls.Add(Me.tlp_contadores, 1, 0)
        Me.tlp_encabezado_mail.Controls.Add(Me.bt_descarga_seleccionados, 0, 0)
        Me.tlp_encabezado_mail.Controls.Add(Me.bt_consultar_email, 4, 0)
        Me.tlp_encabezado_mail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_encabezado_mail.Location = New System.Drawing.Point(3, 3)
        Me.tlp_encabezado_mail.Name = "tlp_encabezado_mail"
        Me.tlp_encabezado_mail.RowCount = 1
        Me.tlp_encabezado_mail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_encabezado_mail.Size = New System.Drawing.Size(617, 44)
        Me.tlp_encabezado_mail.TabIndex = 2
        '
        'tlp_email_seleccionados
        '
        Me.tlp_email_seleccionados.ColumnCount = 1
        Me.tlp_email_seleccionados.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_email_seleccionados.Controls.Add(Me.tb_email_seleccionados, 0, 1)
        Me.tlp_email_seleccionados.Controls.Add(Me.lb_Email_seleccionados, 0, 0)
        Me.tlp_email_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_email_seleccionados.Location = New System.Drawing.Point(249, 3)
        Me.tlp_email_seleccionados.Name = "tlp_email_seleccionados"
        Me.tlp_email_seleccionados.RowCount = 2
        Me.tlp_email_seleccionados.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tlp_email_seleccionados.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.tlp_email_seleccionados.Size = New System.Drawing.Size(117, 38)
        Me.tlp_email_seleccionados.TabIndex = 12
        '
        'tb_email_seleccionados
        '
        Me.tb_email_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_email_seleccionados.Location = New System.Drawing.Point(3, 18)
        Me.tb_email_seleccionados.Name = "tb_email_seleccionados"
        Me.tb_email_seleccionados.Size = New System.Drawing.Size(111, 20)
        Me.tb_email_seleccionados.TabIndex = 0
        '
        'lb_Email_seleccionados
        '
        Me.lb_Email_seleccionados.AutoSize = True
        Me.lb_Email_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_Email_seleccionados.Location = New System.Drawing.Point(3, 0)
        Me.lb_Email_seleccionados.Name = "lb_Email_seleccionados"
        Me.lb_Email_seleccionados.Size = New System.Drawing.Size(111, 15)
        Me.lb_Email_seleccionados.TabIndex = 2
        Me.lb_Email_seleccionados.Text = "Email Seleccionados"
        '
        'tlp_contadores
        '
        Me.tlp_contadores.ColumnCount = 1
        Me.tlp_contadores.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_contadores.Controls.Add(Me.tb_contador_email, 0, 1)
        Me.tlp_contadores.Controls.Add(Me.lb_contador_email, 0, 0)
        Me.tlp_contadores.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_contadores.Location = New System.Drawing.Point(123, 0)
        Me.tlp_contadores.Margin = New System.Windows.Forms.Padding(0)
        Me.tlp_contadores.Name = "tlp_contadores"
        Me.tlp_contadores.RowCount = 2
        Me.tlp_contadores.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tlp_contadores.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.tlp_contadores.Size = New System.Drawing.Size(123, 44)
        Me.tlp_contadores.TabIndex = 11
        '
        'tb_contador_email
        '
        Me.tb_contador_email.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_contador_email.Location = New System.Drawing.Point(3, 20)
        Me.tb_contador_email.Name = "tb_contador_email"
        Me.tb_contador_email.Size = New System.Drawing.Size(117, 20)
        Me.tb_contador_email.TabIndex = 0
        '
        'lb_contador_email
        '
        Me.lb_contador_email.AutoSize = True
        Me.lb_contador_email.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_contador_email.Location = New System.Drawing.Point(3, 0)
        Me.lb_contador_email.Name = "lb_contador_email"
        Me.lb_contador_email.Size = New System.Drawing.Size(117, 17)
        Me.lb_contador_email.TabIndex = 1
        Me.lb_contador_email.Text = "Email no descargados"
        '
        'bt_descarga_seleccionados
        '
        Me.bt_descarga_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_descarga_seleccionados.Location = New System.Drawing.Point(3, 3)
        Me.bt_descarga_seleccionados.Name = "bt_descarga_seleccionados"
        Me.bt_descarga_seleccionados.Size = New System.Drawing.Size(117, 38)
        Me.bt_descarga_seleccionados.TabIndex = 4
        Me.bt_descarga_seleccionados.Text = "Descargar_seleccionados"
        Me.bt_descarga_seleccionados.UseVisualStyleBackColor = True
        '
        'bt_consultar_email
        '
        Me.bt_consultar_email.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_consultar_email.Location = New System.Drawing.Point(495, 3)
        Me.bt_consultar_email.Name = "bt_consultar_email"
        Me.bt_consultar_email.Size = New System.Drawing.Size(119, 38)
        Me.bt_consultar_email.TabIndex = 0
        Me.bt_consultar_email.Text = "Descarga Completa"
        Me.bt_consultar_email.UseVisualStyleBackColor = True
        Me.bt_consultar_email.Visible = False
        '
        'gb_fichereos
        '
        Me.tlp_mail_files.SetColumnSpan(Me.gb_fichereos, 5)
        Me.gb_fichereos.Controls.Add(Me.tlp_files)
        Me.gb_fichereos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_fichereos.Location = New System.Drawing.Point(3, 375)
        Me.gb_fichereos.Name = "gb_fichereos"
        Me.tlp_mail_files.SetRowSpan(Me.gb_fichereos, 4)
        Me.gb_fichereos.Size = New System.Drawing.Size(629, 245)
        Me.gb_fichereos.TabIndex = 7
        Me.gb_fichereos.TabStop = False
        Me.gb_fichereos.Text = "Ficheros para descargar"
        '
        'tlp_files
        '
        Me.tlp_files.ColumnCount = 1
        Me.tlp_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_files.Controls.Add(Me.tlp_encabezado_files, 0, 0)
        Me.tlp_files.Controls.Add(Me.dtg_ficheros, 0, 1)
        Me.tlp_files.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_files.Location = New System.Drawing.Point(3, 16)
        Me.tlp_files.Name = "tlp_files"
        Me.tlp_files.RowCount = 2
        Me.tlp_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlp_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_files.Size = New System.Drawing.Size(623, 226)
        Me.tlp_files.TabIndex = 0
        '
        'tlp_encabezado_files
        '
        Me.tlp_encabezado_files.ColumnCount = 5
        Me.tlp_encabezado_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_files.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_encabezado_files.Controls.Add(Me.tlp_ficheros_seleccionados, 0, 0)
        Me.tlp_encabezado_files.Controls.Add(Me.tlp_contador_ficheros, 0, 0)
        Me.tlp_encabezado_files.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_encabezado_files.Location = New System.Drawing.Point(3, 3)
        Me.tlp_encabezado_files.Name = "tlp_encabezado_files"
        Me.tlp_encabezado_files.RowCount = 1
        Me.tlp_encabezado_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_encabezado_files.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.tlp_encabezado_files.Size = New System.Drawing.Size(617, 44)
        Me.tlp_encabezado_files.TabIndex = 3
        '
        'tlp_ficheros_seleccionados
        '
        Me.tlp_ficheros_seleccionados.ColumnCount = 1
        Me.tlp_ficheros_seleccionados.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_ficheros_seleccionados.Controls.Add(Me.tb_ficheros_seleccionados, 0, 1)
        Me.tlp_ficheros_seleccionados.Controls.Add(Me.lb_ficheros_seleccionados, 0, 0)
        Me.tlp_ficheros_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_ficheros_seleccionados.Location = New System.Drawing.Point(126, 3)
        Me.tlp_ficheros_seleccionados.Name = "tlp_ficheros_seleccionados"
        Me.tlp_ficheros_seleccionados.RowCount = 2
        Me.tlp_ficheros_seleccionados.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tlp_ficheros_seleccionados.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.tlp_ficheros_seleccionados.Size = New System.Drawing.Size(117, 38)
        Me.tlp_ficheros_seleccionados.TabIndex = 13
        '
        'tb_ficheros_seleccionados
        '
        Me.tb_ficheros_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_ficheros_seleccionados.Location = New System.Drawing.Point(3, 18)
        Me.tb_ficheros_seleccionados.Name = "tb_ficheros_seleccionados"
        Me.tb_ficheros_seleccionados.Size = New System.Drawing.Size(111, 20)
        Me.tb_ficheros_seleccionados.TabIndex = 0
        '
        'lb_ficheros_seleccionados
        '
        Me.lb_ficheros_seleccionados.AutoSize = True
        Me.lb_ficheros_seleccionados.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_ficheros_seleccionados.Location = New System.Drawing.Point(3, 0)
        Me.lb_ficheros_seleccionados.Name = "lb_ficheros_seleccionados"
        Me.lb_ficheros_seleccionados.Size = New System.Drawing.Size(111, 15)
        Me.lb_ficheros_seleccionados.TabIndex = 2
        Me.lb_ficheros_seleccionados.Text = "Ficheros Seleccionados"
        '
        'tlp_contador_ficheros
        '
        Me.tlp_contador_ficheros.ColumnCount = 1
        Me.tlp_contador_ficheros.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_contador_ficheros.Controls.Add(Me.tb_ficheros_para_descargar, 0, 1)
        Me.tlp_contador_ficheros.Controls.Add(Me.lb_ficheros_para_descargar, 0, 0)
        Me.tlp_contador_ficheros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_contador_ficheros.Location = New System.Drawing.Point(0, 0)
        Me.tlp_contador_ficheros.Margin = New System.Windows.Forms.Padding(0)
        Me.tlp_contador_ficheros.Name = "tlp_contador_ficheros"
        Me.tlp_contador_ficheros.RowCount = 2
        Me.tlp_contador_ficheros.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.tlp_contador_ficheros.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.tlp_contador_ficheros.Size = New System.Drawing.Size(123, 44)
        Me.tlp_contador_ficheros.TabIndex = 12
        '
        'tb_ficheros_para_descargar
        '
        Me.tb_ficheros_para_descargar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_ficheros_para_descargar.Location = New System.Drawing.Point(3, 20)
        Me.tb_ficheros_para_descargar.Name = "tb_ficheros_para_descargar"
        Me.tb_ficheros_para_descargar.Size = New System.Drawing.Size(117, 20)
        Me.tb_ficheros_para_descargar.TabIndex = 0
        '
        'lb_ficheros_para_descargar
        '
        Me.lb_ficheros_para_descargar.AutoSize = True
        Me.lb_ficheros_para_descargar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_ficheros_para_descargar.Location = New System.Drawing.Point(3, 0)
        Me.lb_ficheros_para_descargar.Name = "lb_ficheros_para_descargar"
        Me.lb_ficheros_para_descargar.Size = New System.Drawing.Size(117, 17)
        Me.lb_ficheros_para_descargar.TabIndex = 1
        Me.lb_ficheros_para_descargar.Text = "Ficheros para Descargar"
        '
        'dtg_ficheros
        '
        Me.dtg_ficheros.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtg_ficheros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtg_ficheros.Location = New System.Drawing.Point(3, 53)
        Me.dtg_ficheros.Name = "dtg_ficheros"
        Me.dtg_ficheros.Size = New System.Drawing.Size(617, 170)
        Me.dtg_ficheros.TabIndex = 2
        '
        'Gb_visor
        '
        Me.tlp_mail_files.SetColumnSpan(Me.Gb_visor, 5)
        Me.Gb_visor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Gb_visor.Location = New System.Drawing.Point(638, 127)
        Me.Gb_visor.Name = "Gb_visor"
        Me.tlp_mail_files.SetRowSpan(Me.Gb_visor, 8)
        Me.Gb_visor.Size = New System.Drawing.Size(636, 493)
        Me.Gb_visor.TabIndex = 9
        Me.Gb_visor.TabStop = False
        Me.Gb_visor.Text = "Visor de Documentos"
        '
        'gb_buscador
        '
        Me.tlp_mail_files.SetColumnSpan(Me.gb_buscador, 3)
        Me.gb_buscador.Controls.Add(Me.tlp_buscador)
        Me.gb_buscador.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_buscador.Location = New System.Drawing.Point(638, 3)
        Me.gb_buscador.Name = "gb_buscador"
        Me.tlp_mail_files.SetRowSpan(Me.gb_buscador, 2)
        Me.gb_buscador.Size = New System.Drawing.Size(375, 118)
        Me.gb_buscador.TabIndex = 14
        Me.gb_buscador.TabStop = False
        Me.gb_buscador.Text = "Buscador"
        '
        'tlp_buscador
        '
        Me.tlp_buscador.ColumnCount = 3
        Me.tlp_buscador.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.tlp_buscador.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_buscador.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.tlp_buscador.Controls.Add(Me.dtp_f_descarga, 1, 6)
        Me.tlp_buscador.Controls.Add(Me.lb_f_descarga, 1, 5)
        Me.tlp_buscador.Controls.Add(Me.lb_f_mail, 1, 3)
        Me.tlp_buscador.Controls.Add(Me.lb_acounting, 0, 5)
        Me.tlp_buscador.Controls.Add(Me.lb_filename, 0, 3)
        Me.tlp_buscador.Controls.Add(Me.lb_from, 0, 1)
        Me.tlp_buscador.Controls.Add(Me.dtp_f_mail, 1, 4)
        Me.tlp_buscador.Controls.Add(Me.lbx_datos, 2, 0)
        Me.tlp_buscador.Controls.Add(Me.tb_from, 0, 2)
        Me.tlp_buscador.Controls.Add(Me.tb_nombrefichero, 0, 4)
        Me.tlp_buscador.Controls.Add(Me.tb_acountingdocument, 0, 6)
        Me.tlp_buscador.Controls.Add(Me.tlp_botones, 0, 0)
        Me.tlp_buscador.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_buscador.Location = New System.Drawing.Point(3, 16)
        Me.tlp_buscador.Name = "tlp_buscador"
        Me.tlp_buscador.RowCount = 7
        Me.tlp_buscador.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 22.0!))
        Me.tlp_buscador.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.tlp_buscador.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.tlp_buscador.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.tlp_buscador.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.tlp_buscador.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.tlp_buscador.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 13.0!))
        Me.tlp_buscador.Size = New System.Drawing.Size(369, 99)
        Me.tlp_buscador.TabIndex = 13
        '
        'dtp_f_descarga
        '
        Me.dtp_f_descarga.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtp_f_descarga.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtp_f_descarga.Location = New System.Drawing.Point(169, 84)
        Me.dtp_f_descarga.Name = "dtp_f_descarga"
        Me.dtp_f_descarga.Size = New System.Drawing.Size(67, 20)
        Me.dtp_f_descarga.TabIndex = 6
        '
        'lb_f_descarga
        '
        Me.lb_f_descarga.AutoSize = True
        Me.lb_f_descarga.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_f_descarga.Location = New System.Drawing.Point(169, 69)
        Me.lb_f_descarga.Name = "lb_f_descarga"
        Me.lb_f_descarga.Size = New System.Drawing.Size(67, 12)
        Me.lb_f_descarga.TabIndex = 4
        Me.lb_f_descarga.Text = "Fecha Descarga"
        Me.lb_f_descarga.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lb_f_mail
        '
        Me.lb_f_mail.AutoSize = True
        Me.lb_f_mail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_f_mail.Location = New System.Drawing.Point(169, 45)
        Me.lb_f_mail.Name = "lb_f_mail"
        Me.lb_f_mail.Size = New System.Drawing.Size(67, 12)
        Me.lb_f_mail.TabIndex = 3
        Me.lb_f_mail.Text = "Fecha Email"
        Me.lb_f_mail.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lb_acounting
        '
        Me.lb_acounting.AutoSize = True
        Me.lb_acounting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_acounting.Location = New System.Drawing.Point(3, 69)
        Me.lb_acounting.Name = "lb_acounting"
        Me.lb_acounting.Size = New System.Drawing.Size(160, 12)
        Me.lb_acounting.TabIndex = 2
        Me.lb_acounting.Text = "AcountingDocument"
        Me.lb_acounting.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lb_filename
        '
        Me.lb_filename.AutoSize = True
        Me.lb_filename.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_filename.Location = New System.Drawing.Point(3, 45)
        Me.lb_filename.Name = "lb_filename"
        Me.lb_filename.Size = New System.Drawing.Size(160, 12)
        Me.lb_filename.TabIndex = 1
        Me.lb_filename.Text = "Nombre_fichero"
        Me.lb_filename.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lb_from
        '
        Me.lb_from.AutoSize = True
        Me.lb_from.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_from.Location = New System.Drawing.Point(3, 21)
        Me.lb_from.Name = "lb_from"
        Me.lb_from.Size = New System.Drawing.Size(160, 12)
        Me.lb_from.TabIndex = 0
        Me.lb_from.Text = "From"
        Me.lb_from.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'dtp_f_mail
        '
        Me.dtp_f_mail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtp_f_mail.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtp_f_mail.Location = New System.Drawing.Point(169, 60)
        Me.dtp_f_mail.Name = "dtp_f_mail"
        Me.dtp_f_mail.Size = New System.Drawing.Size(67, 20)
        Me.dtp_f_mail.TabIndex = 5
        '
        'lbx_datos
        '
        Me.lbx_datos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbx_datos.FormattingEnabled = True
        Me.lbx_datos.Location = New System.Drawing.Point(242, 3)
        Me.lbx_datos.Name = "lbx_datos"
        Me.tlp_buscador.SetRowSpan(Me.lbx_datos, 7)
        Me.lbx_datos.Size = New System.Drawing.Size(124, 93)
        Me.lbx_datos.TabIndex = 7
        Me.lbx_datos.Visible = False
        '
        'tb_from
        '
        Me.tlp_buscador.SetColumnSpan(Me.tb_from, 2)
        Me.tb_from.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_from.Location = New System.Drawing.Point(3, 36)
        Me.tb_from.Name = "tb_from"
        Me.tb_from.Size = New System.Drawing.Size(233, 20)
        Me.tb_from.TabIndex = 8
        '
        'tb_nombrefichero
        '
        Me.tb_nombrefichero.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_nombrefichero.Location = New System.Drawing.Point(3, 60)
        Me.tb_nombrefichero.Name = "tb_nombrefichero"
        Me.tb_nombrefichero.Size = New System.Drawing.Size(160, 20)
        Me.tb_nombrefichero.TabIndex = 9
        '
        'tb_acountingdocument
        '
        Me.tb_acountingdocument.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_acountingdocument.Location = New System.Drawing.Point(3, 84)
        Me.tb_acountingdocument.Name = "tb_acountingdocument"
        Me.tb_acountingdocument.Size = New System.Drawing.Size(160, 20)
        Me.tb_acountingdocument.TabIndex = 10
        '
        'tlp_botones
        '
        Me.tlp_botones.ColumnCount = 5
        Me.tlp_buscador.SetColumnSpan(Me.tlp_botones, 2)
        Me.tlp_botones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_botones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_botones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_botones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_botones.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_botones.Controls.Add(Me.bt_filtrar, 0, 0)
        Me.tlp_botones.Controls.Add(Me.bt_limpiar, 4, 0)
        Me.tlp_botones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_botones.Location = New System.Drawing.Point(0, 0)
        Me.tlp_botones.Margin = New System.Windows.Forms.Padding(0)
        Me.tlp_botones.Name = "tlp_botones"
        Me.tlp_botones.RowCount = 1
        Me.tlp_botones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_botones.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.tlp_botones.Size = New System.Drawing.Size(239, 21)
        Me.tlp_botones.TabIndex = 11
        '
        'bt_filtrar
        '
        Me.bt_filtrar.BackgroundImage = My.Resources.Resources.lupa
        Me.bt_filtrar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_filtrar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_filtrar.Location = New System.Drawing.Point(0, 0)
        Me.bt_filtrar.Margin = New System.Windows.Forms.Padding(0)
        Me.bt_filtrar.Name = "bt_filtrar"
        Me.bt_filtrar.Size = New System.Drawing.Size(47, 21)
        Me.bt_filtrar.TabIndex = 0
        Me.bt_filtrar.UseVisualStyleBackColor = True
        '
        'bt_limpiar
        '
        Me.bt_limpiar.BackgroundImage = My.Resources.Resources.limpiar
        Me.bt_limpiar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_limpiar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_limpiar.Location = New System.Drawing.Point(188, 0)
        Me.bt_limpiar.Margin = New System.Windows.Forms.Padding(0)
        Me.bt_limpiar.Name = "bt_limpiar"
        Me.bt_limpiar.Size = New System.Drawing.Size(51, 21)
        Me.bt_limpiar.TabIndex = 1
        Me.bt_limpiar.UseVisualStyleBackColor = True
        '
        'bt_matching
        '
        Me.bt_matching.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_matching.Location = New System.Drawing.Point(511, 65)
        Me.bt_matching.Name = "bt_matching"
        Me.bt_matching.Size = New System.Drawing.Size(121, 56)
        Me.bt_matching.TabIndex = 17
        Me.bt_matching.Text = "Matching Bills"
        Me.bt_matching.UseVisualStyleBackColor = True
        '
        'Mail_Files
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1277, 623)
        Me.Controls.Add(Me.tlp_mail_files)
        Me.Name = "Mail_Files"
        Me.Text = "Mail_Files"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.tlp_mail_files.ResumeLayout(False)
        Me.tlp_cuenta_mail.ResumeLayout(False)
        Me.tlp_password.ResumeLayout(False)
        Me.tlp_password.PerformLayout()
        Me.gb_email.ResumeLayout(False)
        Me.tlp_email.ResumeLayout(False)
        CType(Me.dtg_email, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlp_encabezado_mail.ResumeLayout(False)
        Me.tlp_email_seleccionados.ResumeLayout(False)
        Me.tlp_email_seleccionados.PerformLayout()
        Me.tlp_contadores.ResumeLayout(False)
        Me.tlp_contadores.PerformLayout()
        Me.gb_fichereos.ResumeLayout(False)
        Me.tlp_files.ResumeLayout(False)
        Me.tlp_encabezado_files.ResumeLayout(False)
        Me.tlp_ficheros_seleccionados.ResumeLayout(False)
        Me.tlp_ficheros_seleccionados.PerformLayout()
        Me.tlp_contador_ficheros.ResumeLayout(False)
        Me.tlp_contador_ficheros.PerformLayout()
        CType(Me.dtg_ficheros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gb_buscador.ResumeLayout(False)
        Me.tlp_buscador.ResumeLayout(False)
        Me.tlp_buscador.PerformLayout()
        Me.tlp_botones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gb_fichereos As GroupBox
    Friend WithEvents tlp_mail_files As TableLayoutPanel
    Friend WithEvents bt_descarga_seleccionados As Button
    Friend WithEvents bt_previsualizar As Button
    Friend WithEvents bt_consultar_email As Button
    Friend WithEvents tlp_password As TableLayoutPanel
    Friend WithEvents bt_cambiar_pass As Button
    Friend WithEvents bt_new_pass As Button
    Friend WithEvents tb_new_pass As TextBox
    Friend WithEvents gb_email As GroupBox
    Friend WithEvents tlp_email As TableLayoutPanel
    Friend WithEvents dtg_email As DataGridView
    Friend WithEvents tlp_files As TableLayoutPanel
    Friend WithEvents dtg_ficheros As DataGridView
    Friend WithEvents tlp_encabezado_mail As TableLayoutPanel
    Friend WithEvents tlp_encabezado_files As TableLayoutPanel
    Friend WithEvents Gb_visor As GroupBox
    Friend WithEvents tlp_cuenta_mail As TableLayoutPanel
    Friend WithEvents bt_seleccionar_cuenta_mail As Button
    Friend WithEvents cb_cuenta_mail As ComboBox
    Friend WithEvents tlp_email_seleccionados As TableLayoutPanel
    Friend WithEvents tb_email_seleccionados As TextBox
    Friend WithEvents tlp_contadores As TableLayoutPanel
    Friend WithEvents tb_contador_email As TextBox
    Friend WithEvents lb_contador_email As Label
    Friend WithEvents lb_Email_seleccionados As Label
    Friend WithEvents tlp_ficheros_seleccionados As TableLayoutPanel
    Friend WithEvents tb_ficheros_seleccionados As TextBox
    Friend WithEvents lb_ficheros_seleccionados As Label
    Friend WithEvents tlp_contador_ficheros As TableLayoutPanel
    Friend WithEvents tb_ficheros_para_descargar As TextBox
    Friend WithEvents lb_ficheros_para_descargar As Label
    Friend WithEvents bt_devolver_factura As Button
    Friend WithEvents bt_carga_manual As Button
    Friend WithEvents gb_buscador As GroupBox
    Friend WithEvents tlp_buscador As TableLayoutPanel
    Friend WithEvents dtp_f_descarga As DateTimePicker
    Friend WithEvents lb_f_descarga As Label
    Friend WithEvents lb_f_mail As Label
    Friend WithEvents lb_acounting As Label
    Friend WithEvents lb_filename As Label
    Friend WithEvents lb_from As Label
    Friend WithEvents dtp_f_mail As DateTimePicker
    Friend WithEvents lbx_datos As ListBox
    Friend WithEvents tb_from As TextBox
    Friend WithEvents tb_nombrefichero As TextBox
    Friend WithEvents tb_acountingdocument As TextBox
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents tlp_botones As TableLayoutPanel
    Friend WithEvents bt_filtrar As Button
    Friend WithEvents bt_limpiar As Button
    Friend WithEvents bt_pagares As Button
    Friend WithEvents bt_general_index As Button
    Friend WithEvents bt_estado_facturas As Button
    Friend WithEvents bt_matching As Button
    Friend WithEvents bt_workflow As Button
    Friend WithEvents bt_usuarios As Button
End Class
