' Stand-in for the company's SMTP server, which cannot be had here (Debian's OpenSMTPD fails the
' TLS handshake with Mono's SmtpClient). A small submission server: EHLO, STARTTLS with the
' trusted localhost certificate, AUTH LOGIN and PLAIN checked by a bind to the sign-in directory
' (user@domain signs in as the directory person whose uid is the local part), MAIL FROM, RCPT TO,
' DATA, RSET, NOOP, QUIT. Each accepted message is stored whole as a .eml file in the folder
' given.
' Usage: mono ServidorSmtp.exe <port> <certificate.pfx> <pfx password> <mail folder> <ldap host:port>
Imports System.DirectoryServices.Protocols
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Module ServidorSmtp
    Private certificado As X509Certificate2
    Private carpeta As String
    Private directorio As String

    Sub Main(args As String())
        certificado = New X509Certificate2(args(1), args(2))
        carpeta = args(3)
        directorio = args(4)
        Directory.CreateDirectory(carpeta)
        Dim escucha As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        escucha.Start()
        Console.WriteLine("ServidorSmtp: listening on 127.0.0.1:" & args(0))
        Do
            Dim cliente = escucha.AcceptTcpClient()
            Dim hilo As New Thread(Sub() Atender(cliente)) With {.IsBackground = True}
            hilo.Start()
        Loop
    End Sub

    Private Sub Atender(cliente As TcpClient)
        Using cliente
            Try
                Dim sesion As New Sesion(cliente.GetStream())
                sesion.Conversar()
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is AuthenticationException
                Console.WriteLine("ServidorSmtp: " & ex.Message)
            End Try
        End Using
    End Sub

    ''' <summary>A simple bind of the local part as uid under ou=people; True when the directory accepts it.</summary>
    Private Function Autenticar(usuario As String, clave As String) As Boolean
        If clave = "" Then Return False
        Dim partes = directorio.Split(":"c)
        Dim uid = usuario.Split("@"c)(0)
        Try
            Using ldap As New LdapConnection(New LdapDirectoryIdentifier(partes(0), Integer.Parse(partes(1)), False, False))
                ldap.SessionOptions.SecureSocketLayer = True
                ldap.Credential = New NetworkCredential("uid=" & uid & ",ou=people,dc=empresa,dc=example", clave)
                ldap.Bind()
                Return True
            End Using
        Catch ex As LdapException
            Return False
        End Try
    End Function

    Private Class Sesion
        Private flujo As Stream
        Private lector As StreamReader
        Private tls As Boolean
        Private usuario As String
        Private remitente As String
        Private ReadOnly destinatarios As New List(Of String)

        Public Sub New(red As Stream)
            Cambiar(red)
        End Sub

        Private Sub Cambiar(nuevo As Stream)
            flujo = nuevo
            lector = New StreamReader(flujo, Encoding.ASCII, False, 1)
        End Sub

        Private Sub Responder(linea As String)
            Dim bytes = Encoding.ASCII.GetBytes(linea & vbCrLf)
            flujo.Write(bytes, 0, bytes.Length)
            flujo.Flush()
        End Sub

        Private Function Leer() As String
            Dim linea = lector.ReadLine()
            If linea Is Nothing Then Throw New IOException("connection closed")
            Return linea
        End Function

        Public Sub Conversar()
            Responder("220 localhost ESMTP ServidorSmtp")
            Do
                Dim linea = Leer()
                Dim verbo = linea.Split(" "c)(0).ToUpperInvariant()
                Dim resto = If(linea.Length > verbo.Length, linea.Substring(verbo.Length + 1).Trim(), "")
                Select Case verbo
                    Case "EHLO", "HELO"
                        Reiniciar()
                        If verbo = "HELO" Then
                            Responder("250 localhost")
                        ElseIf tls Then
                            Responder("250-localhost")
                            Responder("250 AUTH LOGIN PLAIN")
                        Else
                            Responder("250-localhost")
                            Responder("250 STARTTLS")
                        End If
                    Case "STARTTLS"
                        If tls Then
                            Responder("503 5.5.1 TLS already active")
                        Else
                            Responder("220 2.0.0 Ready to start TLS")
                            Dim ssl As New SslStream(flujo, False)
                            ssl.AuthenticateAsServer(certificado, False, SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12, False)
                            Cambiar(ssl)
                            tls = True
                            usuario = Nothing
                            Reiniciar()
                        End If
                    Case "AUTH"
                        Autenticacion(resto)
                    Case "MAIL"
                        If usuario Is Nothing Then
                            Responder("530 5.7.0 Authentication required")
                        Else
                            Reiniciar()
                            remitente = Direccion(resto)
                            Responder("250 2.1.0 OK")
                        End If
                    Case "RCPT"
                        If remitente Is Nothing Then
                            Responder("503 5.5.1 MAIL first")
                        Else
                            destinatarios.Add(Direccion(resto))
                            Responder("250 2.1.5 OK")
                        End If
                    Case "DATA"
                        If destinatarios.Count = 0 Then
                            Responder("503 5.5.1 RCPT first")
                        Else
                            Responder("354 End data with <CR><LF>.<CR><LF>")
                            Guardar()
                            Responder("250 2.0.0 OK: queued")
                            Reiniciar()
                        End If
                    Case "RSET"
                        Reiniciar()
                        Responder("250 2.0.0 OK")
                    Case "NOOP"
                        Responder("250 2.0.0 OK")
                    Case "QUIT"
                        Responder("221 2.0.0 Bye")
                        Return
                    Case Else
                        Responder("502 5.5.2 Command not recognized")
                End Select
            Loop
        End Sub

        Private Sub Reiniciar()
            remitente = Nothing
            destinatarios.Clear()
        End Sub

        Private Shared Function Direccion(argumento As String) As String
            Dim i = argumento.IndexOf("<"c)
            Dim j = argumento.IndexOf(">"c)
            If i >= 0 AndAlso j > i Then Return argumento.Substring(i + 1, j - i - 1)
            Return argumento.Substring(argumento.IndexOf(":"c) + 1).Trim()
        End Function

        Private Shared Function Base64(texto As String) As String
            Return Encoding.UTF8.GetString(Convert.FromBase64String(texto))
        End Function

        Private Sub Autenticacion(argumento As String)
            If Not tls Then
                Responder("538 5.7.11 Encryption required for requested authentication mechanism")
                Return
            End If
            Dim partes = argumento.Split(" "c)
            Dim nombre As String
            Dim clave As String
            Try
                Select Case partes(0).ToUpperInvariant()
                    Case "PLAIN"
                        Dim datos As String
                        If partes.Length > 1 Then
                            datos = partes(1)
                        Else
                            Responder("334 ")
                            datos = Leer()
                        End If
                        Dim campos = Base64(datos).Split(ChrW(0))
                        nombre = campos(1)
                        clave = campos(2)
                    Case "LOGIN"
                        If partes.Length > 1 Then
                            nombre = Base64(partes(1))
                        Else
                            Responder("334 " & Convert.ToBase64String(Encoding.ASCII.GetBytes("Username:")))
                            nombre = Base64(Leer())
                        End If
                        Responder("334 " & Convert.ToBase64String(Encoding.ASCII.GetBytes("Password:")))
                        clave = Base64(Leer())
                    Case Else
                        Responder("504 5.5.4 Unrecognized authentication type")
                        Return
                End Select
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is IndexOutOfRangeException
                Responder("501 5.5.2 Cannot decode the credentials")
                Return
            End Try
            If Autenticar(nombre, clave) Then
                usuario = nombre
                Responder("235 2.7.0 Authentication successful")
            Else
                Responder("535 5.7.8 Authentication credentials invalid")
            End If
        End Sub

        ''' <summary>Reads the message up to the lone dot, undoes the dot-stuffing and stores it as a .eml file.</summary>
        Private Sub Guardar()
            Dim mensaje As New StringBuilder
            Do
                Dim linea = Leer()
                If linea = "." Then Exit Do
                If linea.StartsWith("..") Then linea = linea.Substring(1)
                mensaje.Append(linea).Append(vbCrLf)
            Loop
            Dim nombre = Now.ToString("yyyyMMdd_HHmmss_fff") & "_" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".eml"
            Dim temporal = Path.Combine(carpeta, "." & nombre)
            File.WriteAllText(temporal, mensaje.ToString(), Encoding.ASCII)
            File.Move(temporal, Path.Combine(carpeta, nombre))
            Console.WriteLine("ServidorSmtp: " & usuario & " -> " & String.Join(", ", destinatarios) & ": " & nombre)
        End Sub
    End Class
End Module
