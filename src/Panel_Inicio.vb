''' <summary>
''' Handles the login form. It checks the email and password against the directory through
''' autenticarLDAP, then loads the employee's permission slugs into permisos. It remembers the email
''' in the settings and admits only users holding the entry slug. For an admitted user it closes the
''' last open access record, inserts a new one, and opens Mail_Files with the employee id, the
''' permissions and the new access id. The order matters: both queries use auth.id_empleado_auth,
''' which is set only by a successful authentication.
''' </summary>
Public Class Panel_Inicio
    Public usuario As String
    Public contraseña As String

    ''' <summary>
    ''' Filled by recuperar_permisos and never cleared, so a second successful login in the same
    ''' form appends every slug again.
    ''' </summary>
    Public permisos As New ArrayList

    Private auth = New autenticarLDAP
    Private cnx As New Conexion(1)
    Private lect As MySqlConnector.MySqlDataReader

    Private Sub Panelinicio_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' ChkUser is set by a successful login below, so from then on the remembered email is
        ' prefilled and the cursor starts in the password box.
        If My.Settings.ChkUser = True Then
                email.Text = My.Settings.StrUser
                password.Select()
                password.Focus()

            Else
                email.Text = ""
            End If

            Me.AcceptButton = btn_autenticar

    End Sub

    Private Sub btn_autenticar_Click(sender As Object, e As EventArgs) Handles btn_autenticar.Click
        ' In VB an empty string equals Nothing, so a blank field takes the Else branch.
        If email.Text <> Nothing And password.Text <> Nothing Then
            ' On failure autenticarUsuarioLDAP shows its own message before returning False, so
            ' the user sees two messages.
            If auth.autenticarUsuarioLDAP("LDAPS://", My.Settings.Servidor_LDAP, email.Text, password.Text) Then

                'Recuperación de permisos del usuaio
                recuperar_permisos()

                ' Mostrar la ventana principal pasando como parámetro el _id_acceso
                Dim aplicacion As New Mail_Files
                aplicacion._auth_id = auth.id_empleado_auth
                aplicacion._permisos = permisos
                ' The email is saved before the permission check, so a user who is refused is
                ' still remembered.
                My.Settings.ChkUser = True ' Cambiar a True para que recuerde los datos de la última sesión
                My.Settings.StrUser = email.Text ' Actualizar con lo que contenga cada vez
                My.Settings.Save()
                My.Settings.Reload()
                ' The form is hidden rather than closed, so Application.ExitThread below is what
                ' ends the program for a refused user.
                Me.Hide()

                Dim permiso = "acceso_bralaTro"
                ' Entry requires the "acceso_bralaTro" slug. Without it, the message loop
                ' on this thread is ended and no session is recorded.
                If Not permisos.Contains(permiso) Then
                    MsgBox("No tiene acceso a BralaTro")
                    Application.ExitThread()
                    Return
                End If


                ' recuperar_permisos closed this connection, so it has to be reopened here.
                If Not cnx.isOpen Then cnx.abrirConexion()
                'Actualizar la salida
                Dim _id_acceso As Integer
                Dim consulta As String
                consulta = "SELECT id_acceso FROM gstpr_acceso WHERE fecha_salida IS NULL AND usuario = " & auth.id_empleado_auth
                lect = cnx.consulta(consulta)
                If lect.HasRows Then
                    ' When several rows have no exit time, each read overwrites _id_acceso. Only
                    ' the last one read gets closed; with open rows 5 and 9 read in that order,
                    ' only 9 is updated.
                    While lect.Read
                        _id_acceso = lect("id_acceso")
                    End While
                    lect.Close()
                    Dim cnx2 As New Conexion(1)
                    consulta = "UPDATE gstpr_acceso SET fecha_salida = Now() WHERE id_acceso = " & _id_acceso
                    cnx2.manipuladorDatos(consulta)
                    cnx2.cerrarConexion()
                Else
                    lect.Close()
                End If
                ' Insertar el acceso
                consulta = "INSERT INTO gstpr_acceso (usuario, fecha_acceso) VALUES (" & auth.id_empleado_auth & ", Now())"
                cnx.manipuladorDatos(consulta)
                ' The value cnx.ultimo_id returns for the table becomes the session id that
                ' Mail_Files receives.
                aplicacion._id_acceso = cnx.ultimo_id("gstpr_acceso")
                aplicacion.Show()
                cnx.cerrarConexion()

            Else
                password.Text = ""
                MsgBox("Error de autenticación, compruebe los datos.", vbExclamation)
                cnx.cerrarConexion()
            End If
        Else
            password.Text = ""
            MsgBox("Error de autenticación, compruebe que todos los campos estan rellenos.", vbExclamation)
            cnx.cerrarConexion()
        End If
        ' These run after every branch. After a failed attempt the password box was already
        ' cleared, so contraseña ends up empty.
        usuario = email.Text
        contraseña = password.Text
    End Sub
    ''' <summary>
    ''' Collects the permissions granted directly to the user and those granted through the user's
    ''' roles. UNION and GROUP BY keep one row per permission id. Because of the LEFT JOIN, an id
    ''' with no row in permissions adds a DBNull slug.
    ''' </summary>
    Private Sub recuperar_permisos()
        If Not cnx.isOpen Then cnx.abrirConexion()

        Dim consulta As String = "SELECT p.slug 
         FROM(SELECT p.permission_id
              FROM permission_user AS p
              WHERE p.user_id = " & auth.id_empleado_auth & " UNION
              SELECT pr.permission_id
              FROM permission_role AS pr
              WHERE pr.role_id IN (SELECT role_id FROM role_user WHERE user_id = " & auth.id_empleado_auth & ")) AS s
              LEFT JOIN permissions AS p On p.id = s.permission_id
              GROUP BY s.permission_id"
        lect = cnx.consulta(consulta)
        While lect.Read
            permisos.Add(lect("slug"))
        End While
        lect.Close()

        cnx.cerrarConexion()
    End Sub

    Private Sub btn_entorno_Click(sender As Object, e As EventArgs) Handles btn_entorno.Click
        Dim form_entorno As New Entorno_form
        ' _auth is assigned through the class name, before the new instance is shown.
        Entorno_form._auth = email.Text
        form_entorno.Show()
    End Sub
End Class
