Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property ChkUser() As Boolean
            Get
                Return CType(Me("ChkUser"), Boolean)
            End Get
            Set
                Me("ChkUser") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property StrUser() As String
            Get
                Return CType(Me("StrUser"), String)
            End Get
            Set
                Me("StrUser") = Value
            End Set
        End Property
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("server=203.0.113.10;port=23306;database=intranet;user id=usuario_app;password=<PASSWORD>;SslMode=Required;UseCompression=True;Allow User Variables=True;AllowLoadLocalInfile=True")>
        Public ReadOnly Property Conexion_intranet() As String
            Get
                Return CType(Me("Conexion_intranet"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("server=203.0.113.10;port=43306;database=intranet;user id=usuario_app;password=<PASSWORD>;SslMode=Required;UseCompression=True;Allow User Variables=True;AllowLoadLocalInfile=True")>
        Public ReadOnly Property Conexion_intranet_preproduccion() As String
            Get
                Return CType(Me("Conexion_intranet_preproduccion"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Server=192.168.10.20;Database=Logic;User ID=importador;Password=<PASSWORD>;TrustServerCertificate=True;")>
        Public ReadOnly Property Conexion_sage() As String
            Get
                Return CType(Me("Conexion_sage"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Server=srv-sql.example;Database=CuentaCliente_19593;User ID=importador;Password=<PASSWORD>;TrustServerCertificate=True;")>
        Public ReadOnly Property Conexion_cuentacliente_sql() As String
            Get
                Return CType(Me("Conexion_cuentacliente_sql"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("mail.empresa.example:636")>
        Public ReadOnly Property Servidor_LDAP() As String
            Get
                Return CType(Me("Servidor_LDAP"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("mail.empresa.example")>
        Public ReadOnly Property Servidor_POP3() As String
            Get
                Return CType(Me("Servidor_POP3"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("mail.solvirel-e.com")>
        Public ReadOnly Property Servidor_SMTP() As String
            Get
                Return CType(Me("Servidor_SMTP"), String)
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.BralaTro.My.MySettings
            Get
                Return Global.BralaTro.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
