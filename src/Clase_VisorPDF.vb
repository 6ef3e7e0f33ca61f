Imports System.Security.Cryptography
Imports Microsoft.Office.Interop

''' <summary>
''' Shows or opens one file given by path, either inside a container control (images, Word
''' documents) or through the operating system's default application, and reads two folder paths for
''' one mail account when it is built.
''' </summary>
Public Class Clase_VisorPDF
    Public _auth_id As String
    Public _permisos As ArrayList
    Public id_asunto As Integer
    Public id_cliente As Integer
    Dim ruta_previsualizar As String
    Dim ruta_destino_ficheros As String
    Dim id_cuenta_mail_solvirel As Integer

    ''' <summary>
    ''' Each path comes from the lanrato_configuracion row of this account that has no f_eliminar
    ''' date; the account id is joined into the SQL as a plain number.
    ''' </summary>
    Public Sub New(ByVal permisos As ArrayList, ByVal _auth_id As String, ByVal id_cuenta_mail_solvirel As Integer)
        Me._permisos = permisos
        Me._auth_id = _auth_id
        Me.id_cuenta_mail_solvirel = id_cuenta_mail_solvirel
        Dim funciones As New Funciones(Me._permisos, Me._auth_id)
        ruta_previsualizar = funciones.consulta_string("SELECT ruta_previsualizar FROM lanrato_configuracion WHERE f_eliminar IS NULL AND id_cuenta_mail_solvirel = " & id_cuenta_mail_solvirel, "ruta_previsualizar")
        ruta_destino_ficheros = funciones.consulta_string("SELECT ruta_destino_ficheros FROM lanrato_configuracion WHERE f_eliminar IS NULL AND id_cuenta_mail_solvirel = " & id_cuenta_mail_solvirel, "ruta_destino_ficheros")
    End Sub

    ''' <summary>
    ''' Streams the file through MD5, so large files are not loaded whole; BitConverter gives
    ''' uppercase pairs such as "0A-FF", and removing the dashes leaves 32 hex characters.
    ''' File.OpenRead throws if the path does not exist.
    ''' </summary>
    Function CreateMD5Sum(ByVal MiArchivo As String) As String
        Using md5 As MD5 = MD5.Create()
            Using stream As System.IO.FileStream = System.IO.File.OpenRead(MiArchivo)
                Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", String.Empty)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' True only when the lookup returns text that IsNumeric accepts, so an empty or non-numeric
    ''' result counts as not found. Backslashes are doubled because MySQL treats them as escapes
    ''' inside string literals, and quotes are doubled; for example a'b is sent as 'a''b'.
    ''' </summary>
    Function existe_lanrato(ByVal hash As String) As Boolean
        Dim funciones As New Funciones(Me._permisos, Me._auth_id)
        Dim existe As Boolean = False
        If IsNumeric(funciones.consulta_string("SELECT id_hash_file FROM lanrato_uids_email_hash_files WHERE hash_file = '" & Replace(Replace(hash, "\", "\\"), "'", "''") & "'", "id_hash_file")) Then
            existe = True
        End If
        Return existe
    End Function

    ''' <summary>
    ''' Empty or missing paths are reported in a message box and the method returns without error,
    ''' so callers cannot tell from here whether anything opened. A relative path is resolved
    ''' against the current directory before the existence check.
    ''' </summary>
    Private Sub AbrirConVisorPredeterminado(ByVal rutaCompleta As String)
        If String.IsNullOrWhiteSpace(rutaCompleta) Then
            MsgBox("Ruta de archivo vacía.")
            Return
        End If

        Dim rutaFull = IO.Path.GetFullPath(rutaCompleta)
        If Not IO.File.Exists(rutaFull) Then
            MsgBox("No existe el archivo: " & rutaFull)
            Return
        End If

        Dim carpeta = IO.Path.GetDirectoryName(rutaFull)

        ' GetDirectoryName yields Nothing for a root path, so the current directory is used as the
        ' working folder in that case.
        Dim psi As New ProcessStartInfo(rutaFull) With {
            .UseShellExecute = True,
            .Verb = "open",
            .WorkingDirectory = If(String.IsNullOrEmpty(carpeta), Environment.CurrentDirectory, carpeta)
        }
        ' Mono's shell execute does not hand a document on to the desktop's opener: xdg-open does.
        If Environment.OSVersion.Platform = PlatformID.Unix Then psi = New ProcessStartInfo("xdg-open", """" & rutaFull & """") With {.UseShellExecute = False, .WorkingDirectory = psi.WorkingDirectory}
        ' Exceptions from Process.Start, such as no application registered for the extension, are
        ' not caught here; abrir_doc wraps the call in Try.
        Process.Start(psi)
    End Sub

    ''' <summary>
    ''' Clears the container first, so unlisted or empty-case extensions leave it blank. resultado
    ''' is never reassigned, so the result is always -1.
    ''' </summary>
    Public Function abrir_doc1(ByVal ruta As String, ByVal ctr As Control) As Integer
        ctr.Controls.Clear()
        Dim resultado As Integer = -1
        ' Takes the text after the last dot and compares it case-sensitively: "factura.PDF" gives
        ' "PDF", which matches, but "Pdf" matches no case. A name with no dot yields the whole
        ' path, which matches nothing.
        Dim extension_fichero As String = ruta.Split(".")(ruta.Split(".").Count - 1)
        ' Splits on backslash only; for "C:\docs\f.pdf" fichero is "f.pdf" and ruta becomes
        ' "C:\docs\", so ruta & fichero rebuilds the original path. With forward slashes fichero
        ' is the whole path and ruta becomes "".
        Dim fichero As String = ruta.Split("\")(ruta.Split("\").Count - 1)
        ruta = ruta.Substring(0, ruta.Length - fichero.Length)

        Select Case extension_fichero
            Case "pdf", "PDF"
                AbrirConVisorPredeterminado(ruta & fichero)

            Case "xls", "xlsx", "xlsm", "xml"
            Case "jpg", "png", "jpeg", "bmp"
                Dim pic As New PictureBox
                pic.Dock = DockStyle.Fill
                pic.SizeMode = PictureBoxSizeMode.Zoom
                ctr.Controls.Add(pic)
                ' Image.FromFile keeps the file locked for as long as the image is alive, so the
                ' file cannot be moved or deleted while it is shown.
                pic.Image = Image.FromFile(ruta & fichero)
            Case "txt"
            ' Word renders the document: it is opened through Interop, the whole text is selected
            ' and copied, and the RTF is read back from the clipboard into the text box. This
            ' needs Word installed, a thread that can use the clipboard, and it replaces whatever
            ' the user had copied.
            Case "docx", "docm", "doc", "dat"
                Dim rtb As New System.Windows.Forms.RichTextBox
                rtb.Dock = DockStyle.Fill
                rtb.Text = ""
                ctr.Controls.Add(rtb)

                Dim dataClipboard As IDataObject
                Dim filename As String
                Dim missing As System.Object

                filename = ruta & fichero
                Dim objDoc As Word.Document
                Dim objApp As New Word.ApplicationClass
                missing = System.Reflection.Missing.Value
                Dim objDocs As Word.Documents
                objDocs = objApp.Documents
                ' Documents.Open is given Missing.Value for every optional argument so Word uses
                ' its own defaults.
                objDoc = objDocs.Open(filename, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing)
                objDoc.ActiveWindow.Selection.WholeStory()
                objDoc.ActiveWindow.Selection.Copy()
                dataClipboard = Clipboard.GetDataObject()
                rtb.Rtf = dataClipboard.GetData(DataFormats.Rtf).ToString
                ' The document is closed before Quit so that Word shuts down without that document
                ' still open.
                objDoc.Close()
                objApp.Quit()
            Case "htm", "html"
            Case "bin"
                AbrirConVisorPredeterminado(ruta & fichero)
        End Select

        Return resultado
    End Function

    ''' <summary>
    ''' Any extension goes to the default application, and the container then shows an informational
    ''' label. Because an empty or missing path only shows a message box and does not throw, the
    ''' label is added in those cases too. Any exception is shown to the user, and the method always
    ''' returns 0.
    ''' </summary>
    Public Function abrir_doc(ByVal ruta As String, ByVal ctr As Control) As Integer
        Try
            ' Abre cualquier archivo con la aplicación que el SO tenga asociada.
            AbrirConVisorPredeterminado(ruta)
            ' Limpia el contenedor y deja un mensaje informativo.
            If ctr IsNot Nothing Then
                ctr.Controls.Clear()
                Dim lbl As New Label() With {
                    .Text = "Documento abierto con la aplicación predeterminada de Windows.",
                    .Dock = DockStyle.Fill,
                    .TextAlign = ContentAlignment.MiddleCenter
                }
                ctr.Controls.Add(lbl)
            End If

        Catch ex As Exception
            MsgBox("Error en ver_documento: " & ex.Message)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Follows the same extension branches and path split as abrir_doc1 on ruta_origen, returning
    ''' -1. There is no "bin" case here, so such files leave the container empty.
    ''' </summary>
    Public Function imprimir_doc(ByVal ruta_origen As String, ByVal ruta_destino As String, ByVal ctr As Control) As Integer
        ctr.Controls.Clear()
        Dim resultado As Integer = -1
        Dim extension_fichero As String = ruta_origen.Split(".")(ruta_origen.Split(".").Count - 1)
        Dim fichero As String = ruta_origen.Split("\")(ruta_origen.Split("\").Count - 1)
        ruta_origen = ruta_origen.Substring(0, ruta_origen.Length - fichero.Length)

        Select Case extension_fichero
            Case "pdf", "PDF"
                AbrirConVisorPredeterminado(ruta_origen & fichero)

            Case "xls", "xlsx", "xlsm", "xml"
            Case "jpg", "png", "jpeg", "bmp"
                Dim pic As New PictureBox
                pic.Dock = DockStyle.Fill
                pic.SizeMode = PictureBoxSizeMode.Zoom
                ctr.Controls.Add(pic)
                pic.Image = Image.FromFile(ruta_origen & fichero)
            Case "txt"
            Case "docx", "docm", "doc", "dat"
                Dim rtb As New System.Windows.Forms.RichTextBox
                rtb.Dock = DockStyle.Fill
                rtb.Text = ""
                ctr.Controls.Add(rtb)

                Dim dataClipboard As IDataObject
                Dim filename As String
                Dim missing As System.Object

                filename = ruta_origen & fichero
                Dim objDoc As Word.Document
                Dim objApp As New Word.ApplicationClass
                missing = System.Reflection.Missing.Value
                Dim objDocs As Word.Documents
                objDocs = objApp.Documents
                objDoc = objDocs.Open(filename, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing, missing)
                objDoc.ActiveWindow.Selection.WholeStory()
                objDoc.ActiveWindow.Selection.Copy()
                dataClipboard = Clipboard.GetDataObject()
                rtb.Rtf = dataClipboard.GetData(DataFormats.Rtf).ToString
                objDoc.Close()
                objApp.Quit()
            Case "htm", "html"
        End Select

        Return resultado
    End Function

End Class
