Imports System.Text

''' <summary>Delivers a message into the demo mailbox of dovecot (its Maildir) and takes it away again.</summary>
Public Class Buzon
    Implements IDisposable

    ''' <summary>
    ''' Maildir of the demo invoice account. A file written into its new subfolder is treated by the
    ''' mail server as an unread message, with no SMTP step involved.
    ''' </summary>
    Private Const Maildir As String = "/var/lib/bralatro-mail/facturas@empresa.example/Maildir"
    ''' <summary>
    ''' Ids of the messages this instance delivered; Dispose matches them as file-name prefixes.
    ''' </summary>
    Private ReadOnly entregados As New List(Of String)

    ''' <summary>Delivers a message from remitente with the given attachments (name, content); returns its Message-ID.</summary>
    Public Function Entregar(remitente As String, ParamArray adjuntos() As Tuple(Of String, Byte())) As String
        ' The dashless GUID serves as Message-ID, subject suffix, boundary suffix and file name.
        ' Each message is therefore unique, and its file can be traced back to it.
        Dim id = Guid.NewGuid().ToString("N")
        Dim frontera = "frontera_" & id
        Dim eml As New StringBuilder
        eml.Append("From: " & remitente & vbCrLf & "To: facturas@empresa.example" & vbCrLf & "Subject: Prueba " & id & vbCrLf &
                   "Date: Tue, 01 Dec 2026 10:00:00 +0000" & vbCrLf & "Message-ID: <" & id & "@prueba.example>" & vbCrLf &
                   "MIME-Version: 1.0" & vbCrLf & "Content-Type: multipart/mixed; boundary=""" & frontera & """" & vbCrLf & vbCrLf &
                   "--" & frontera & vbCrLf & "Content-Type: text/plain" & vbCrLf & vbCrLf & "Prueba" & vbCrLf)
        For Each a In adjuntos
            ' Each attachment becomes a base64 octet-stream part that carries its own file name.
            eml.Append("--" & frontera & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf &
                       "Content-Disposition: attachment; filename=""" & a.Item1 & """" & vbCrLf &
                       "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & Convert.ToBase64String(a.Item2) & vbCrLf)
        Next
        ' The boundary followed by "--" closes the multipart body.
        eml.Append("--" & frontera & "--" & vbCrLf)
        Dim nombre = Path.Combine(Maildir, "new", id & ".prueba")
        File.WriteAllText(nombre, eml.ToString())
        entregados.Add(id)
        Return id
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Both new and cur are scanned. Once a message has been read, Maildir may move it to cur
        ' and append flags to its name, and StartsWith on the id still matches the renamed file.
        For Each carpeta In {"new", "cur"}
            For Each f In Directory.GetFiles(Path.Combine(Maildir, carpeta))
                If entregados.Any(Function(id) Path.GetFileName(f).StartsWith(id)) Then File.Delete(f)
            Next
        Next
    End Sub
End Class
