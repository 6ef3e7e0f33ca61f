' Form that shows a grid of users and keeps pending buyer invoices synchronized while it is open.
' On load it runs one synchronization straight away and shows the returned error text if there is
' any. It then starts a timer that repeats the synchronization at the interval set by
' SincronizacionFacturasPendientesCompradores. The user grid is built by the Funciones and
' Consultas helpers, styled by formato_dtg and bound through a BindingSource. Closing the form
' stops and releases the timer.
Imports Microsoft.Office.Interop
Imports MySql.Data.MySqlClient
Imports OpenPop.Pop3
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System.Data.SqlClient

Public Class UsuariosSolvirel
    Public _auth_id As String
    Public _id_acceso As Integer
    Public _permisos As ArrayList
    Public dt_factura_devuelta As New DataTable
    Public cuenta_mail As String
    Public pass As String
    Public id_cuenta_mail_solvirel As Integer
    Dim h As String
    Public dt_original As New DataTable
    Public dt_filtrar As New DataTable
    Public dt_copy As New DataTable
    ''' <summary>
    ''' Set once by IniciarTimerSincronizacionFacturasCompradores and cleared in FormClosed, so
    ''' Nothing means no timer is running.
    ''' </summary>
    Private _timerFacturasCompradoresSync As Timer
    ''' <summary>
    ''' id_acceso arrives as a String and is converted to Integer when stored in _id_acceso.
    ''' </summary>
    Public Sub New(_auth_id As String, id_acceso As String, permisos As ArrayList)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me._auth_id = _auth_id
        Me._id_acceso = id_acceso
        Me._permisos = permisos

    End Sub
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub
    Private Sub UsuariosSolvirel_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim c As New Consultas(Me._permisos, Me._auth_id)
        Dim df As New Funciones(Me._permisos, Me._auth_id)

        ' Ejecutar returns Nothing on success, otherwise error text; loading continues either way.
        Dim errSync As String = SincronizacionFacturasPendientesCompradores.Ejecutar(Me._auth_id, Me._permisos)
        If errSync IsNot Nothing Then
            MsgBox("No se pudo sincronizar facturas pendientes compradores desde SQL Server a MariaDB." & vbCrLf & vbCrLf & errSync, MsgBoxStyle.Exclamation, "Usuarios Solvirel · sincronización")
        End If

        ' Started after the first sync, so the next run comes one full interval later.
        IniciarTimerSincronizacionFacturasCompradores()

        Dim gb_usuarios As New GroupBox
        gb_usuarios = df.crear_gb("gb_usuarios", "Usuarios", "1")

        Dim dtg_usuarios As New DataGridView
        dtg_usuarios = df.crear_dtg("dtg_usuarios")

        Dim dt_usuarios As New DataTable
        dt_usuarios = c.consulta_datatable(1, c.consulta_usuarios_solvirel)
        dtg_usuarios.DataSource = Nothing

        ' Called before DataSource is set, so the DataBindingComplete handler is already attached
        ' when the binding below completes.
        formato_dtg(1, dtg_usuarios)

        Dim Source As New BindingSource
        Source.DataSource = dt_usuarios
        dtg_usuarios.DataSource = Source

        gb_usuarios.Controls.Add(dtg_usuarios)

        ' Only the group box's direct children are covered, which here is just the grid.
        For Each ctrl As Control In gb_usuarios.Controls
            ctrl.Font = New Font("arial", 9, FontStyle.Regular)
        Next
        ' Places the group at column 0, row 1, spanning 3 columns and 6 rows.
        Me.tlp_usuariosmeisa.Controls.Add(gb_usuarios, 0, 1)
        Me.tlp_usuariosmeisa.SetColumnSpan(gb_usuarios, 3)
        Me.tlp_usuariosmeisa.SetRowSpan(gb_usuarios, 6)
    End Sub
    Private Sub IniciarTimerSincronizacionFacturasCompradores()
        ' Guard against a second timer and duplicate Tick handlers.
        If _timerFacturasCompradoresSync IsNot Nothing Then Return
        _timerFacturasCompradoresSync = New Timer With {
            .Interval = SincronizacionFacturasPendientesCompradores.IntervaloTimerMs
        }
        AddHandler _timerFacturasCompradoresSync.Tick, AddressOf TimerFacturasCompradoresSync_Tick
        _timerFacturasCompradoresSync.Start()
    End Sub

    Private Sub TimerFacturasCompradoresSync_Tick(sender As Object, e As EventArgs)
        ' The returned error text is discarded here, so failures on later runs are not shown to
        ' the user.
        SincronizacionFacturasPendientesCompradores.Ejecutar(Me._auth_id, Me._permisos)
    End Sub

    Private Sub UsuariosSolvirel_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If _timerFacturasCompradoresSync IsNot Nothing Then
            _timerFacturasCompradoresSync.Stop()
            ' The handler is removed before Dispose, and the field is reset so the guard in
            ' IniciarTimerSincronizacionFacturasCompradores allows a new timer.
            RemoveHandler _timerFacturasCompradoresSync.Tick, AddressOf TimerFacturasCompradoresSync_Tick
            _timerFacturasCompradoresSync.Dispose()
            _timerFacturasCompradoresSync = Nothing
        End If
    End Sub
    ''esta funcion sirve para dar formato a los datagrid cargados en los paneles.
    Public Sub formato_dtg(ByVal id_ As Integer, ByVal dtg As DataGridView)
        ' The Formatos_dtg instance stays reachable through the handler attached below.
        Dim fdg As New Formatos_dtg(Me._permisos, Me._auth_id, Me.id_cuenta_mail_solvirel)
        dtg.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        dtg.AllowUserToAddRows = False

        ' Only id_ 1 attaches the alternating-row-colour handler; 2, 3, 4 and any other value get
        ' just the shared settings above.
        Select Case id_

            Case 1
                AddHandler dtg.DataBindingComplete, AddressOf fdg.dgv_DataBindingComplete_solo_alternar_color_filas
            Case 2, 3, 4
        End Select
    End Sub

End Class
