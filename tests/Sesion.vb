Imports BralaTro

''' <summary>Signs in through the startup form and reads what the SMTP stand-in stored.</summary>
Public Module Sesion
    ''' <summary>Signs in through the default instance of Panel_Inicio, as the program starts.</summary>
    Public Function Entrar(usuario As String, clave As String) As Panel_Inicio
        Dim inicio = BralaTro.My.MyProject.Forms.Panel_Inicio
        inicio.Show()
        inicio.email.Text = usuario
        inicio.password.Text = clave
        inicio.btn_autenticar.PerformClick()
        Return inicio
    End Function

    ''' <summary>Signs in as usuario.admin and returns the Mail_Files that opens.</summary>
    Public Function Principal() As Mail_Files
        Entrar("usuario.admin", "Admin2026!")
        Return Application.OpenForms.OfType(Of Mail_Files)().Last()
    End Function

    ''' <summary>The control of that type and name inside a container (the program finds its controls by name).</summary>
    Public Function Control(Of T As Control)(contenedor As Control, nombre As String) As T
        Return New Funciones(Nothing, "1001").ObtenerControles(Of T)(contenedor).Single(Function(c) c.Name = nombre)
    End Function

    ''' <summary>The grid of that name inside a control.</summary>
    Public Function Rejilla(contenedor As Control, nombre As String) As DataGridView
        Return Control(Of DataGridView)(contenedor, nombre)
    End Function

    ''' <summary>A left click of the mouse on a control (at x, y inside it), through its window messages as the X server sends them.</summary>
    Public Sub Clic(c As Control, Optional x As Integer = 5, Optional y As Integer = 5)
        Dim procedimiento = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each mensaje In {&H201, &H202}
            Dim m = Message.Create(c.Handle, mensaje, New IntPtr(If(mensaje = &H201, 1, 0)), New IntPtr(x + (y << 16)))
            procedimiento.Invoke(c, {m})
        Next
    End Sub

    ''' <summary>A double-click on a control, as its DoubleClick event.</summary>
    Public Sub DobleClic(c As Control)
        c.GetType().GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Raises a grid's cell event as a click of the user does.</summary>
    Public Sub Pulsar(g As DataGridView, evento As String, columna As String, fila As Integer)
        g.GetType().GetMethod("On" & evento, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(g, {New DataGridViewCellEventArgs(g.Columns(columna).Index, fila)})
    End Sub
End Module

''' <summary>The messages that the SMTP stand-in stores after this object was made.</summary>
Public Class Enviados
    Private Const Carpeta As String = "/var/lib/bralatro-smtp/enviados"
    Private ReadOnly antes As New HashSet(Of String)(Directory.GetFiles(Carpeta))

    Public Function Nuevos() As List(Of MimeKit.MimeMessage)
        Return Directory.GetFiles(Carpeta, "*.eml").Where(Function(f) Not antes.Contains(f) AndAlso Not Path.GetFileName(f).StartsWith(".")).
            OrderBy(Function(f) f).Select(Function(f) MimeKit.MimeMessage.Load(f)).ToList()
    End Function
End Class
