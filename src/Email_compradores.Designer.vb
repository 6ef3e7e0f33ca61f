<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Email_compradores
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
        Me.tlp_adjuntar_doc = New System.Windows.Forms.TableLayoutPanel()
        Me.bt_anadir_adjunto = New System.Windows.Forms.Button()
        Me.tlp_para = New System.Windows.Forms.TableLayoutPanel()
        Me.lb_motivo = New System.Windows.Forms.Label()
        Me.tb_para = New System.Windows.Forms.TextBox()
        Me.lb_para = New System.Windows.Forms.Label()
        Me.lb_asunto = New System.Windows.Forms.Label()
        Me.cb_asunto = New System.Windows.Forms.ComboBox()
        Me.tb_asunto = New System.Windows.Forms.TextBox()
        Me.gb_datos_origen = New System.Windows.Forms.GroupBox()
        Me.bt_anadir_concopia = New System.Windows.Forms.Button()
        Me.gb_adjuntar_doc = New System.Windows.Forms.GroupBox()
        Me.tb_concopia = New System.Windows.Forms.TextBox()
        Me.tb_texto_libre = New System.Windows.Forms.TextBox()
        Me.tlp_cuerpo_mensaje = New System.Windows.Forms.TableLayoutPanel()
        Me.tb_texto_por_defecto = New System.Windows.Forms.TextBox()
        Me.lb_texto_por_defecto = New System.Windows.Forms.Label()
        Me.lb_texto_libre = New System.Windows.Forms.Label()
        Me.gb_cuerpo_mensaje = New System.Windows.Forms.GroupBox()
        Me.tlp_email = New System.Windows.Forms.TableLayoutPanel()
        Me.gb_otros_destinatarios = New System.Windows.Forms.GroupBox()
        Me.tlp_concopia = New System.Windows.Forms.TableLayoutPanel()
        Me.lb_concopia = New System.Windows.Forms.Label()
        Me.bt_enviar = New System.Windows.Forms.Button()
        Me.tlp_adjuntar_doc.SuspendLayout()
        Me.tlp_para.SuspendLayout()
        Me.gb_datos_origen.SuspendLayout()
        Me.gb_adjuntar_doc.SuspendLayout()
        Me.tlp_cuerpo_mensaje.SuspendLayout()
        Me.gb_cuerpo_mensaje.SuspendLayout()
        Me.tlp_email.SuspendLayout()
        Me.gb_otros_destinatarios.SuspendLayout()
        Me.tlp_concopia.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlp_adjuntar_doc
        '
        Me.tlp_adjuntar_doc.ColumnCount = 4
        Me.tlp_adjuntar_doc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_adjuntar_doc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlp_adjuntar_doc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlp_adjuntar_doc.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlp_adjuntar_doc.Controls.Add(Me.bt_anadir_adjunto, 0, 0)
        Me.tlp_adjuntar_doc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_adjuntar_doc.Location = New System.Drawing.Point(3, 16)
        Me.tlp_adjuntar_doc.Name = "tlp_adjuntar_doc"
        Me.tlp_adjuntar_doc.RowCount = 3
        Me.tlp_adjuntar_doc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_adjuntar_doc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_adjuntar_doc.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_adjuntar_doc.Size = New System.Drawing.Size(777, 140)
        Me.tlp_adjuntar_doc.TabIndex = 0
        '
        'bt_anadir_adjunto
        '
        Me.bt_anadir_adjunto.BackgroundImage = Global.BralaTro.My.Resources.Resources.mas1
        Me.bt_anadir_adjunto.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_anadir_adjunto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_anadir_adjunto.Location = New System.Drawing.Point(3, 3)
        Me.bt_anadir_adjunto.Name = "bt_anadir_adjunto"
        Me.bt_anadir_adjunto.Size = New System.Drawing.Size(71, 40)
        Me.bt_anadir_adjunto.TabIndex = 0
        Me.bt_anadir_adjunto.UseVisualStyleBackColor = True
        '
        'tlp_para
        '
        Me.tlp_para.ColumnCount = 4
        Me.tlp_para.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlp_para.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlp_para.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlp_para.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlp_para.Controls.Add(Me.lb_motivo, 0, 1)
        Me.tlp_para.Controls.Add(Me.tb_para, 1, 0)
        Me.tlp_para.Controls.Add(Me.lb_para, 0, 0)
        Me.tlp_para.Controls.Add(Me.lb_asunto, 0, 2)
        Me.tlp_para.Controls.Add(Me.cb_asunto, 1, 1)
        Me.tlp_para.Controls.Add(Me.tb_asunto, 1, 2)
        Me.tlp_para.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_para.Location = New System.Drawing.Point(3, 16)
        Me.tlp_para.Name = "tlp_para"
        Me.tlp_para.RowCount = 3
        Me.tlp_para.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_para.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_para.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_para.Size = New System.Drawing.Size(514, 135)
        Me.tlp_para.TabIndex = 0
        '
        'lb_motivo
        '
        Me.lb_motivo.AutoSize = True
        Me.lb_motivo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_motivo.Location = New System.Drawing.Point(3, 45)
        Me.lb_motivo.Name = "lb_motivo"
        Me.lb_motivo.Size = New System.Drawing.Size(122, 45)
        Me.lb_motivo.TabIndex = 7
        Me.lb_motivo.Text = "Motivo"
        Me.lb_motivo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tb_para
        '
        Me.tlp_para.SetColumnSpan(Me.tb_para, 2)
        Me.tb_para.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_para.Location = New System.Drawing.Point(131, 3)
        Me.tb_para.Name = "tb_para"
        Me.tb_para.Size = New System.Drawing.Size(250, 20)
        Me.tb_para.TabIndex = 4
        '
        'lb_para
        '
        Me.lb_para.AutoSize = True
        Me.lb_para.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_para.Location = New System.Drawing.Point(3, 0)
        Me.lb_para.Name = "lb_para"
        Me.lb_para.Size = New System.Drawing.Size(122, 45)
        Me.lb_para.TabIndex = 0
        Me.lb_para.Text = "Para..."
        Me.lb_para.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb_asunto
        '
        Me.lb_asunto.AutoSize = True
        Me.lb_asunto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_asunto.Location = New System.Drawing.Point(3, 90)
        Me.lb_asunto.Name = "lb_asunto"
        Me.lb_asunto.Size = New System.Drawing.Size(122, 45)
        Me.lb_asunto.TabIndex = 2
        Me.lb_asunto.Text = "Asunto"
        Me.lb_asunto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cb_asunto
        '
        Me.tlp_para.SetColumnSpan(Me.cb_asunto, 3)
        Me.cb_asunto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cb_asunto.FormattingEnabled = True
        Me.cb_asunto.Location = New System.Drawing.Point(131, 48)
        Me.cb_asunto.Name = "cb_asunto"
        Me.cb_asunto.Size = New System.Drawing.Size(380, 21)
        Me.cb_asunto.TabIndex = 5
        '
        'tb_asunto
        '
        Me.tlp_para.SetColumnSpan(Me.tb_asunto, 3)
        Me.tb_asunto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_asunto.Location = New System.Drawing.Point(131, 93)
        Me.tb_asunto.Multiline = True
        Me.tb_asunto.Name = "tb_asunto"
        Me.tb_asunto.Size = New System.Drawing.Size(380, 39)
        Me.tb_asunto.TabIndex = 6
        '
        'gb_datos_origen
        '
        Me.tlp_email.SetColumnSpan(Me.gb_datos_origen, 2)
        Me.gb_datos_origen.Controls.Add(Me.tlp_para)
        Me.gb_datos_origen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_datos_origen.Location = New System.Drawing.Point(3, 3)
        Me.gb_datos_origen.Name = "gb_datos_origen"
        Me.tlp_email.SetRowSpan(Me.gb_datos_origen, 2)
        Me.gb_datos_origen.Size = New System.Drawing.Size(520, 154)
        Me.gb_datos_origen.TabIndex = 0
        Me.gb_datos_origen.TabStop = False
        Me.gb_datos_origen.Text = "Comprador Responsable de Rectificar Factura"
        '
        'bt_anadir_concopia
        '
        Me.bt_anadir_concopia.BackgroundImage = Global.BralaTro.My.Resources.Resources.mas1
        Me.bt_anadir_concopia.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_anadir_concopia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_anadir_concopia.Location = New System.Drawing.Point(468, 3)
        Me.bt_anadir_concopia.Name = "bt_anadir_concopia"
        Me.bt_anadir_concopia.Size = New System.Drawing.Size(46, 39)
        Me.bt_anadir_concopia.TabIndex = 4
        Me.bt_anadir_concopia.UseVisualStyleBackColor = True
        '
        'gb_adjuntar_doc
        '
        Me.tlp_email.SetColumnSpan(Me.gb_adjuntar_doc, 3)
        Me.gb_adjuntar_doc.Controls.Add(Me.tlp_adjuntar_doc)
        Me.gb_adjuntar_doc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_adjuntar_doc.Location = New System.Drawing.Point(3, 323)
        Me.gb_adjuntar_doc.Name = "gb_adjuntar_doc"
        Me.tlp_email.SetRowSpan(Me.gb_adjuntar_doc, 2)
        Me.gb_adjuntar_doc.Size = New System.Drawing.Size(783, 159)
        Me.gb_adjuntar_doc.TabIndex = 1
        Me.gb_adjuntar_doc.TabStop = False
        Me.gb_adjuntar_doc.Text = "Documentos adjuntos"
        '
        'tb_concopia
        '
        Me.tlp_concopia.SetColumnSpan(Me.tb_concopia, 2)
        Me.tb_concopia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_concopia.Location = New System.Drawing.Point(158, 3)
        Me.tb_concopia.Name = "tb_concopia"
        Me.tb_concopia.Size = New System.Drawing.Size(304, 20)
        Me.tb_concopia.TabIndex = 3
        '
        'tb_texto_libre
        '
        Me.tlp_cuerpo_mensaje.SetColumnSpan(Me.tb_texto_libre, 9)
        Me.tb_texto_libre.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_texto_libre.Location = New System.Drawing.Point(107, 48)
        Me.tb_texto_libre.Multiline = True
        Me.tb_texto_libre.Name = "tb_texto_libre"
        Me.tlp_cuerpo_mensaje.SetRowSpan(Me.tb_texto_libre, 2)
        Me.tb_texto_libre.Size = New System.Drawing.Size(933, 84)
        Me.tb_texto_libre.TabIndex = 2
        '
        'tlp_cuerpo_mensaje
        '
        Me.tlp_cuerpo_mensaje.ColumnCount = 10
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_cuerpo_mensaje.Controls.Add(Me.tb_texto_libre, 1, 1)
        Me.tlp_cuerpo_mensaje.Controls.Add(Me.tb_texto_por_defecto, 1, 0)
        Me.tlp_cuerpo_mensaje.Controls.Add(Me.lb_texto_por_defecto, 0, 0)
        Me.tlp_cuerpo_mensaje.Controls.Add(Me.lb_texto_libre, 0, 1)
        Me.tlp_cuerpo_mensaje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_cuerpo_mensaje.Location = New System.Drawing.Point(3, 16)
        Me.tlp_cuerpo_mensaje.Name = "tlp_cuerpo_mensaje"
        Me.tlp_cuerpo_mensaje.RowCount = 3
        Me.tlp_cuerpo_mensaje.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_cuerpo_mensaje.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_cuerpo_mensaje.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_cuerpo_mensaje.Size = New System.Drawing.Size(1043, 135)
        Me.tlp_cuerpo_mensaje.TabIndex = 0
        '
        'tb_texto_por_defecto
        '
        Me.tlp_cuerpo_mensaje.SetColumnSpan(Me.tb_texto_por_defecto, 9)
        Me.tb_texto_por_defecto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tb_texto_por_defecto.Location = New System.Drawing.Point(107, 3)
        Me.tb_texto_por_defecto.Multiline = True
        Me.tb_texto_por_defecto.Name = "tb_texto_por_defecto"
        Me.tb_texto_por_defecto.Size = New System.Drawing.Size(933, 39)
        Me.tb_texto_por_defecto.TabIndex = 1
        '
        'lb_texto_por_defecto
        '
        Me.lb_texto_por_defecto.AutoSize = True
        Me.lb_texto_por_defecto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_texto_por_defecto.Location = New System.Drawing.Point(3, 0)
        Me.lb_texto_por_defecto.Name = "lb_texto_por_defecto"
        Me.lb_texto_por_defecto.Size = New System.Drawing.Size(98, 45)
        Me.lb_texto_por_defecto.TabIndex = 0
        Me.lb_texto_por_defecto.Text = "Texto por defecto"
        Me.lb_texto_por_defecto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lb_texto_libre
        '
        Me.lb_texto_libre.AutoSize = True
        Me.lb_texto_libre.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_texto_libre.Location = New System.Drawing.Point(3, 45)
        Me.lb_texto_libre.Name = "lb_texto_libre"
        Me.lb_texto_libre.Size = New System.Drawing.Size(98, 45)
        Me.lb_texto_libre.TabIndex = 1
        Me.lb_texto_libre.Text = "Texto libre"
        Me.lb_texto_libre.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gb_cuerpo_mensaje
        '
        Me.tlp_email.SetColumnSpan(Me.gb_cuerpo_mensaje, 4)
        Me.gb_cuerpo_mensaje.Controls.Add(Me.tlp_cuerpo_mensaje)
        Me.gb_cuerpo_mensaje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_cuerpo_mensaje.Location = New System.Drawing.Point(3, 163)
        Me.gb_cuerpo_mensaje.Name = "gb_cuerpo_mensaje"
        Me.tlp_email.SetRowSpan(Me.gb_cuerpo_mensaje, 2)
        Me.gb_cuerpo_mensaje.Size = New System.Drawing.Size(1049, 154)
        Me.gb_cuerpo_mensaje.TabIndex = 3
        Me.gb_cuerpo_mensaje.TabStop = False
        Me.gb_cuerpo_mensaje.Text = "Comentarios"
        '
        'tlp_email
        '
        Me.tlp_email.ColumnCount = 4
        Me.tlp_email.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_email.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_email.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_email.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.tlp_email.Controls.Add(Me.gb_cuerpo_mensaje, 0, 2)
        Me.tlp_email.Controls.Add(Me.gb_otros_destinatarios, 2, 0)
        Me.tlp_email.Controls.Add(Me.gb_adjuntar_doc, 0, 4)
        Me.tlp_email.Controls.Add(Me.gb_datos_origen, 0, 0)
        Me.tlp_email.Controls.Add(Me.bt_enviar, 3, 4)
        Me.tlp_email.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_email.Location = New System.Drawing.Point(0, 0)
        Me.tlp_email.Name = "tlp_email"
        Me.tlp_email.RowCount = 6
        Me.tlp_email.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_email.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_email.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_email.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_email.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_email.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_email.Size = New System.Drawing.Size(1055, 485)
        Me.tlp_email.TabIndex = 1
        '
        'gb_otros_destinatarios
        '
        Me.tlp_email.SetColumnSpan(Me.gb_otros_destinatarios, 2)
        Me.gb_otros_destinatarios.Controls.Add(Me.tlp_concopia)
        Me.gb_otros_destinatarios.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gb_otros_destinatarios.Location = New System.Drawing.Point(529, 3)
        Me.gb_otros_destinatarios.Name = "gb_otros_destinatarios"
        Me.tlp_email.SetRowSpan(Me.gb_otros_destinatarios, 2)
        Me.gb_otros_destinatarios.Size = New System.Drawing.Size(523, 154)
        Me.gb_otros_destinatarios.TabIndex = 2
        Me.gb_otros_destinatarios.TabStop = False
        Me.gb_otros_destinatarios.Text = "Añadir Destinatarios"
        '
        'tlp_concopia
        '
        Me.tlp_concopia.ColumnCount = 4
        Me.tlp_concopia.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlp_concopia.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlp_concopia.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.tlp_concopia.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.tlp_concopia.Controls.Add(Me.bt_anadir_concopia, 3, 0)
        Me.tlp_concopia.Controls.Add(Me.lb_concopia, 0, 0)
        Me.tlp_concopia.Controls.Add(Me.tb_concopia, 1, 0)
        Me.tlp_concopia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_concopia.Location = New System.Drawing.Point(3, 16)
        Me.tlp_concopia.Name = "tlp_concopia"
        Me.tlp_concopia.RowCount = 3
        Me.tlp_concopia.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_concopia.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_concopia.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.tlp_concopia.Size = New System.Drawing.Size(517, 135)
        Me.tlp_concopia.TabIndex = 0
        '
        'lb_concopia
        '
        Me.lb_concopia.AutoSize = True
        Me.lb_concopia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lb_concopia.Location = New System.Drawing.Point(3, 0)
        Me.lb_concopia.Name = "lb_concopia"
        Me.lb_concopia.Size = New System.Drawing.Size(149, 45)
        Me.lb_concopia.TabIndex = 0
        Me.lb_concopia.Text = "C/C..."
        Me.lb_concopia.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bt_enviar
        '
        Me.bt_enviar.BackgroundImage = Global.BralaTro.My.Resources.Resources.enviar
        Me.bt_enviar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.bt_enviar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.bt_enviar.Location = New System.Drawing.Point(792, 323)
        Me.bt_enviar.Name = "bt_enviar"
        Me.tlp_email.SetRowSpan(Me.bt_enviar, 2)
        Me.bt_enviar.Size = New System.Drawing.Size(260, 159)
        Me.bt_enviar.TabIndex = 4
        Me.bt_enviar.UseVisualStyleBackColor = True
        '
        'Email_compradores
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1055, 485)
        Me.Controls.Add(Me.tlp_email)
        Me.Name = "Email_compradores"
        Me.Text = "Email_compradores"
        Me.tlp_adjuntar_doc.ResumeLayout(False)
        Me.tlp_para.ResumeLayout(False)
        Me.tlp_para.PerformLayout()
        Me.gb_datos_origen.ResumeLayout(False)
        Me.gb_adjuntar_doc.ResumeLayout(False)
        Me.tlp_cuerpo_mensaje.ResumeLayout(False)
        Me.tlp_cuerpo_mensaje.PerformLayout()
        Me.gb_cuerpo_mensaje.ResumeLayout(False)
        Me.tlp_email.ResumeLayout(False)
        Me.gb_otros_destinatarios.ResumeLayout(False)
        Me.tlp_concopia.ResumeLayout(False)
        Me.tlp_concopia.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlp_adjuntar_doc As TableLayoutPanel
    Friend WithEvents bt_anadir_adjunto As Button
    Friend WithEvents tlp_para As TableLayoutPanel
    Friend WithEvents lb_motivo As Label
    Friend WithEvents tb_para As TextBox
    Friend WithEvents lb_para As Label
    Friend WithEvents lb_asunto As Label
    Friend WithEvents cb_asunto As ComboBox
    Friend WithEvents tb_asunto As TextBox
    Friend WithEvents gb_datos_origen As GroupBox
    Friend WithEvents tlp_email As TableLayoutPanel
    Friend WithEvents gb_cuerpo_mensaje As GroupBox
    Friend WithEvents tlp_cuerpo_mensaje As TableLayoutPanel
    Friend WithEvents tb_texto_libre As TextBox
    Friend WithEvents tb_texto_por_defecto As TextBox
    Friend WithEvents lb_texto_por_defecto As Label
    Friend WithEvents lb_texto_libre As Label
    Friend WithEvents gb_otros_destinatarios As GroupBox
    Friend WithEvents tlp_concopia As TableLayoutPanel
    Friend WithEvents bt_anadir_concopia As Button
    Friend WithEvents lb_concopia As Label
    Friend WithEvents tb_concopia As TextBox
    Friend WithEvents gb_adjuntar_doc As GroupBox
    Friend WithEvents bt_enviar As Button
End Class
