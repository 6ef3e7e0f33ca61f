Imports BralaTro

''' <summary>Jobs 1 to 3 and 12: sign-in, environment, closing and the window buttons.</summary>
Public Class InicioTests
    Inherits ConServidores

    <Fact>
    Public Sub sign_in_opens_Mail_Files_records_the_session_and_closing_ends_it()
        ' Leaves an open session for user 1001, with no fecha_salida set, for the sign-in to
        ' close.
        BD.Ejecutar("INSERT INTO gstpr_acceso (usuario, fecha_acceso) VALUES (1001, NOW())")
        ' MAX picks the id of the row just inserted, since it is the newest session for that user.
        Dim abierta = CInt(BD.Valor("SELECT MAX(id_acceso) FROM gstpr_acceso WHERE usuario = 1001"))
        Dialogos.Probar(
            Sub(d)
                Dim inicio = Entrar("usuario.admin", "Admin2026!")

                ' A sign-in that succeeds shows no message box at all.
                Assert.Empty(d.Tomar())
                Assert.False(inicio.Visible)
                Dim principal = Application.OpenForms.OfType(Of Mail_Files)().Single()
                Assert.Equal("1001", principal._auth_id)
                ' Signing in must close the earlier open session by filling its fecha_salida.
                Assert.NotNull(BD.Valor("SELECT fecha_salida FROM gstpr_acceso WHERE id_acceso = @p0", abierta))
                ' The new session row, whose id the main window holds, stays open: its
                ' fecha_salida reads back as DBNull.
                Assert.IsType(Of DBNull)(BD.Valor("SELECT fecha_salida FROM gstpr_acceso WHERE id_acceso = @p0 AND usuario = 1001", principal._id_acceso))
                Assert.Equal("usuario.admin", BralaTro.My.Settings.StrUser)
                ' A new sign-in form must show the user name remembered in the settings.
                Dim siguiente As New Panel_Inicio
                siguiente.Show()
                Assert.Equal("usuario.admin", siguiente.email.Text)
                siguiente.Close()

                principal.Close()

                ' Closing the main window fills fecha_salida on its own session.
                Assert.NotNull(BD.Valor("SELECT fecha_salida FROM gstpr_acceso WHERE id_acceso = @p0", principal._id_acceso))
                Assert.Empty(Application.OpenForms.OfType(Of Mail_Files)())
            End Sub)
    End Sub

    <Fact>
    Public Sub sign_in_refuses_a_wrong_password_an_empty_field_and_a_user_without_access()
        Dialogos.Probar(
            Sub(d)
                Entrar("usuario.admin", "incorrecta")
                Assert.Equal("Error de autenticación, compruebe los datos.", d.Tomar().Last())

                ' An empty password gives exactly one box, with the "all fields filled" text.
                Entrar("usuario.admin", "")
                Assert.Equal({"Error de autenticación, compruebe que todos los campos estan rellenos."}, d.Tomar())

                ' An address whose domain has no dot.
                Entrar("usuario.admin@empresa", "Admin2026!")
                Assert.Equal("Error de autenticación, compruebe los datos.", d.Tomar().Last())

                ' Counts user 1002's sessions before the attempt, so the check below shows that a
                ' refused sign-in adds no session row.
                Dim sesiones = BD.Valor("SELECT COUNT(*) FROM gstpr_acceso WHERE usuario = 1002")
                Entrar("usuario.sinacceso", "SinAcceso2026!")
                Assert.Equal({"No tiene acceso a BralaTro"}, d.Tomar())
                Assert.Empty(Application.OpenForms.OfType(Of Mail_Files)())
                Assert.Equal(sesiones, BD.Valor("SELECT COUNT(*) FROM gstpr_acceso WHERE usuario = 1002"))
            End Sub)
    End Sub

    <Fact>
    Public Sub environment_window_is_for_usuario_admin_and_preproduction_switches_the_connection()
        Dialogos.Probar(
            Sub(d)
                Dim inicio As New Panel_Inicio
                inicio.Show()
                ' With a user other than usuario.admin in the box, the environment window opens
                ' with the preproduction option disabled.
                inicio.email.Text = "usuario.sinacceso"
                inicio.btn_entorno.PerformClick()
                Dim ventana = Application.OpenForms.OfType(Of Entorno_form)().Last()
                Assert.False(ventana.RadioButton2.Enabled)
                ventana.aceptar_entorno.PerformClick()

                inicio.email.Text = "usuario.admin"
                inicio.btn_entorno.PerformClick()
                ventana = Application.OpenForms.OfType(Of Entorno_form)().Last()
                Assert.True(ventana.RadioButton2.Enabled)
                ' Try/Finally makes sure the shared environment goes back to 0 even when an
                ' assertion fails, so later tests are not left on preproduction.
                Try
                    ventana.RadioButton2.Checked = True
                    ventana.aceptar_entorno.PerformClick()

                    Assert.Equal(BralaTro.My.Settings.Conexion_intranet_preproduccion, New Conexion(1).conectionString)
                    ' CURRENT_USER() returns user@host, so only the user part is compared; the
                    ' preproduction connection signs in as usuario_app_pre.
                    Assert.StartsWith("usuario_app_pre@", CStr(BD.Valor("SELECT CURRENT_USER()")))
                Finally
                    Entorno_form.entorno = 0
                End Try
                ' After the reset, new connections sign in as the normal user again.
                Assert.StartsWith("usuario_app@", CStr(BD.Valor("SELECT CURRENT_USER()")))
            End Sub)
    End Sub

    <Fact>
    Public Sub window_buttons_open_their_window_once_and_refuse_without_the_slug()
        Dialogos.Probar(
            Sub(d)
                ' Built directly with permission slugs, skipping sign-in. The list has no slug for
                ' the pagarés window.
                Dim principal As New Mail_Files With {._auth_id = "1001", ._permisos = New ArrayList From {"acceso_bralaTro", "acceso_estado_facturas"}}
                principal.Show()

                principal.bt_estado_facturas.PerformClick()
                ' The second click must not open a second window; Assert.Single below checks that
                ' only one is open.
                principal.bt_estado_facturas.PerformClick()
                principal.bt_pagares.PerformClick()

                Assert.Single(Application.OpenForms.OfType(Of Estado_Facturas)())
                Assert.Empty(Application.OpenForms.OfType(Of Remesas_Pagares)())
                ' Exactly one box, the refusal for the window without its slug.
                Assert.Equal({"No tienes permiso para acceder a envio de pagarés"}, d.Tomar())
            End Sub)
    End Sub
End Class
