Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("BralaTro.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = Value
            End Set
        End Property

        Private Function Imagen(nombre As String) As Global.System.Drawing.Bitmap
            Return CType(ResourceManager.GetObject(nombre, resourceCulture), Global.System.Drawing.Bitmap)
        End Function

        Friend ReadOnly Property candado_abierto() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("candado_abierto")
            End Get
        End Property

        Friend ReadOnly Property candado_cerrado() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("candado_cerrado")
            End Get
        End Property

        Friend ReadOnly Property checkverde() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("checkverde")
            End Get
        End Property

        Friend ReadOnly Property cubo_basura() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("cubo_basura")
            End Get
        End Property

        Friend ReadOnly Property editar() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("editar")
            End Get
        End Property

        Friend ReadOnly Property enviar() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("enviar")
            End Get
        End Property

        Friend ReadOnly Property excel() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("excel")
            End Get
        End Property

        ''' <summary>The HTML body of the invoice e-mails, with the {{imagen}}, {{texto}} and {{tabla}} marks.</summary>
        Friend ReadOnly Property Facturación_Proveedores() As String
            Get
                Return ResourceManager.GetString("Facturación_Proveedores", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property firma_solvirel() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("firma_solvirel")
            End Get
        End Property

        Friend ReadOnly Property limpiar() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("limpiar")
            End Get
        End Property

        Friend ReadOnly Property logo_solvirel() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("logo_solvirel")
            End Get
        End Property

        Friend ReadOnly Property lupa() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("lupa")
            End Get
        End Property

        Friend ReadOnly Property mas1() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("mas1")
            End Get
        End Property

        Friend ReadOnly Property menos1() As Global.System.Drawing.Bitmap
            Get
                Return Imagen("menos1")
            End Get
        End Property
    End Module
End Namespace
