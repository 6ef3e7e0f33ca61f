' Checks credentials by binding to a directory server, then looks up the employee code for the
' address. Up to three user identifier forms are tried, each over up to two port and encryption
' modes, and the first successful bind stops the search. After that bind, the employee code is
' read from MySQL into id_empleado_auth. The caller reads id_empleado_auth and validado after the
' call returns. Every failure is reported in a message box and returns False.
Imports System.DirectoryServices.Protocols
Imports System.Net

Public Class autenticarLDAP
    Public id_empleado_auth As Integer
    Public validado As Boolean = False

    Private cnx As New Conexion(1)
    Private lect As MySqlConnector.MySqlDataReader


    Public Function autenticarUsuarioLDAP(path As String, dominio As String, email As String, contrasena As String) As Boolean
        Const LDAPS_PORT As Integer = 636
        Const LDAP_PORT As Integer = 389

        Dim base As String = "dc=empresa,dc=example"
        Dim cn As String = ""
        Dim domain As String = ""
        Dim lastException As Exception = Nothing

        If email.Contains("@") Then
            Dim email_separado As String() = Split(email, "@")
            Dim dominio_separado As String() = Split(email_separado(1), ".")
            base = "dc=" & Join(dominio_separado, ",dc=")
            cn = email_separado(0)
            domain = email_separado(1)
        Else
            cn = email
            domain = "empresa.example"
        End If

        ' The three forms are a distinguished name under ou=people, a user@domain name and the
        ' bare name, tried in that order.
        Dim ldapUser As String = "uid=" & cn & ",ou=people," & base
        Dim upnUser As String = cn & "@" & domain
        Dim samAccountUser As String = cn
        Dim serverBase As String = path
        If String.IsNullOrWhiteSpace(serverBase) Then serverBase = "LDAPS://"
        If Not serverBase.EndsWith("://") Then serverBase = serverBase.TrimEnd("/"c) & "://"

        ' An empty password would be an unauthenticated bind, which some directories accept: no attempt is made.
        Dim identifierUser As String() = If(String.IsNullOrEmpty(contrasena), {}, {ldapUser, upnUser, samAccountUser})
        Dim server As String = dominio
        Dim port As Integer = LDAPS_PORT
        ' "host:3269" gives server "host" and port 3269. A port part that is not numeric keeps
        ' 636.
        If dominio.Contains(":") Then
            Dim host = Split(dominio, ":")
            server = host(0)
            If host.Length > 1 AndAlso IsNumeric(host(1)) Then port = CInt(host(1))
        End If

        Dim useSsl As Boolean = serverBase.StartsWith("LDAPS", StringComparison.OrdinalIgnoreCase)
        ' Each tuple holds the port, whether to use SSL and whether to use StartTLS. With the
        ' defaults the attempts are (636, SSL) then (389, StartTLS). With "host:389" only the
        ' first attempt exists.
        Dim attempts As New List(Of Tuple(Of Integer, Boolean, Boolean)) From {
            Tuple.Create(port, useSsl, Not useSsl)
        }
        If port <> LDAP_PORT Then
            attempts.Add(Tuple.Create(LDAP_PORT, False, True))
        End If

        Dim bindOK As Boolean = False

        For Each user As String In identifierUser
            For Each attempt As Tuple(Of Integer, Boolean, Boolean) In attempts
                Try
                    Dim identifier As New LdapDirectoryIdentifier(server, attempt.Item1, False, False)
                    Using ldapConn As New LdapConnection(identifier)
                        ldapConn.AuthType = AuthType.Basic
                        ldapConn.SessionOptions.ProtocolVersion = 3
                        ldapConn.SessionOptions.SecureSocketLayer = attempt.Item2
                        ldapConn.Credential = New NetworkCredential(user, contrasena)
                        'Si hay que forzar StartTls
                        If attempt.Item3 Then
                            ldapConn.SessionOptions.StartTransportLayerSecurity(Nothing)
                        End If
                        ldapConn.Bind()
                        bindOK = True
                        ' This leaves only the inner loop; the bindOK check below also ends the
                        ' outer loop.
                        Exit For
                    End Using
                Catch ex As Exception
                    ' Only the most recent failure is kept, so the error message describes the
                    ' last attempt.
                    lastException = ex
                End Try
            Next

            If bindOK Then Exit For
        Next

        Try
            ' With an empty password no bind is tried, lastException stays Nothing and the message
            ' carries no detail. Throwing here routes to the Catch below, which shows a message
            ' and returns False.
            If Not bindOK Then
                    Dim detail As String = ""
                    If lastException IsNot Nothing Then
                        detail = lastException.Message
                        If lastException.InnerException IsNot Nothing Then detail &= " | Inner: " & lastException.InnerException.Message
                    End If
                    Throw New Exception("No fue posible autenticar en LDAP/LDAPS con los modos de enlace permitidos. " & detail, lastException)
                End If

                ' Set before the employee lookup, so it stays True even when that lookup fails and
                ' the function returns False.
                validado = True

                ' Recuperar el ID_empleado si usan su cuenta de correo solvirel
                If Not cnx.isOpen Then cnx.abrirConexion()
            ' Backslash and quote are doubled for the MySQL literal; the address must match exactly.
            lect = cnx.consulta("SELECT cod_empleado FROM empleados WHERE email = '" & (cn & "@" & domain).Replace("\", "\\").Replace("'", "''") & "'")
            If lect.HasRows Then
                While lect.Read
                    ' The last non-null row wins. If no row matches, the field keeps its earlier
                    ' value, which is 0 on a new instance. A code outside the Integer range fails
                    ' on assignment and ends in the Catch.
                    If Not IsDBNull(lect("cod_empleado")) Then id_empleado_auth = Long.Parse(lect("cod_empleado"))
                End While
                lect.Close()
            Else
                lect.Close()
            End If
            cnx.cerrarConexion()
        Catch ex As Exception
            ' Closed here as well, because an exception skips the close inside the Try.
            cnx.cerrarConexion()
            MsgBox("Error al autenticar usuario LDAP/LDAPS: " & ex.Message, MsgBoxStyle.Exclamation)
            Return False
        End Try

        Return True

    End Function
End Class
