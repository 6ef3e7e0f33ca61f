' Replacement for System.DirectoryServices.Protocols, whose Mono build throws
' NotImplementedException: only the members that autenticarLDAP calls. Bind does a real LDAP v3
' simple bind over TCP (RFC 4511, BER-encoded): TLS from the start (SslStream) when
' SecureSocketLayer is set, or the StartTLS extended operation when StartTransportLayerSecurity
' is called. The server's certificate is validated as usual.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text

Namespace System.DirectoryServices.Protocols

    Public Enum AuthType
        Anonymous = 0
        Basic = 1
        Negotiate = 2
        Ntlm = 3
        Digest = 4
        Sicily = 5
        Dpa = 6
        Msn = 7
        External = 8
        Kerberos = 9
    End Enum

    Public Class LdapException
        Inherits Exception

        Public ReadOnly Property ErrorCode As Integer
        Public ReadOnly Property ServerErrorMessage As String

        Public Sub New(errorCode As Integer, message As String, Optional serverErrorMessage As String = Nothing, Optional inner As Exception = Nothing)
            MyBase.New(message, inner)
            Me.ErrorCode = errorCode
            Me.ServerErrorMessage = serverErrorMessage
        End Sub
    End Class

    Public Class LdapDirectoryIdentifier
        Public ReadOnly Property Servers As String()
        Public ReadOnly Property PortNumber As Integer

        Public Sub New(server As String, portNumber As Integer, fullyQualifiedDnsHostName As Boolean, connectionless As Boolean)
            Servers = {server}
            Me.PortNumber = portNumber
        End Sub
    End Class

    Public Class LdapSessionOptions
        Private ReadOnly conexion As LdapConnection
        Public Property ProtocolVersion As Integer = 3
        Public Property SecureSocketLayer As Boolean

        Friend Sub New(conexion As LdapConnection)
            Me.conexion = conexion
        End Sub

        ''' <summary>Connects and runs the StartTLS extended operation (OID 1.3.6.1.4.1.1466.20037).</summary>
        Public Sub StartTransportLayerSecurity(controls As Object)
            conexion.IniciarTls()
        End Sub
    End Class

    Public Class LdapConnection
        Implements IDisposable

        Private Const OidStartTls As String = "1.3.6.1.4.1.1466.20037"
        Private ReadOnly identificador As LdapDirectoryIdentifier
        Private tcp As TcpClient
        Private flujo As Stream
        Private siguienteId As Integer = 1

        Public Property AuthType As AuthType = AuthType.Negotiate
        Public Property Credential As NetworkCredential
        Public ReadOnly Property SessionOptions As LdapSessionOptions

        Public Sub New(identifier As LdapDirectoryIdentifier)
            identificador = identifier
            SessionOptions = New LdapSessionOptions(Me)
        End Sub

        Private ReadOnly Property Servidor As String
            Get
                Return identificador.Servers(0)
            End Get
        End Property

        Private Sub Conectar()
            If flujo IsNot Nothing Then Return
            Try
                tcp = New TcpClient()
                tcp.Connect(Servidor, identificador.PortNumber)
                flujo = tcp.GetStream()
                If SessionOptions.SecureSocketLayer Then flujo = Cifrar(flujo)
            Catch ex As Exception When TypeOf ex IsNot LdapException
                Cerrar()
                Throw New LdapException(81, "The LDAP server is unavailable.", Nothing, ex)
            End Try
        End Sub

        Private Function Cifrar(s As Stream) As Stream
            Dim ssl As New SslStream(s, False)
            ssl.AuthenticateAsClient(Servidor)
            Return ssl
        End Function

        Friend Sub IniciarTls()
            Conectar()
            Dim peticion = Ber.Etiqueta(&H77, Ber.Etiqueta(&H80, Encoding.ASCII.GetBytes(OidStartTls)))
            Dim codigo = Intercambiar(peticion, &H78)
            If codigo.Item1 <> 0 Then Throw New LdapException(codigo.Item1, "StartTLS failed.", codigo.Item2)
            Try
                flujo = Cifrar(flujo)
            Catch ex As Exception
                Cerrar()
                Throw New LdapException(81, "The LDAP server is unavailable.", Nothing, ex)
            End Try
        End Sub

        ''' <summary>Simple bind with Credential; throws LdapException when the server refuses it.</summary>
        Public Sub Bind()
            Conectar()
            Dim usuario = If(Credential?.UserName, "")
            Dim clave = If(Credential?.Password, "")
            Dim peticion = Ber.Etiqueta(&H60, Ber.Entero(SessionOptions.ProtocolVersion),
                                        Ber.Etiqueta(&H4, Encoding.UTF8.GetBytes(usuario)),
                                        Ber.Etiqueta(&H80, Encoding.UTF8.GetBytes(clave)))
            Dim codigo = Intercambiar(peticion, &H61)
            If codigo.Item1 = 49 Then Throw New LdapException(49, "The supplied credential is invalid.", codigo.Item2)
            If codigo.Item1 <> 0 Then Throw New LdapException(codigo.Item1, "The LDAP bind failed (result " & codigo.Item1 & ").", codigo.Item2)
        End Sub

        ''' <summary>Sends one request and reads the response of the expected tag: (resultCode, diagnosticMessage).</summary>
        Private Function Intercambiar(operacion As Byte(), etiquetaRespuesta As Integer) As Tuple(Of Integer, String)
            Dim mensaje = Ber.Etiqueta(&H30, Ber.Entero(siguienteId), operacion)
            siguienteId += 1
            Try
                flujo.Write(mensaje, 0, mensaje.Length)
                flujo.Flush()
                Dim respuesta = Ber.Leer(flujo)
                Dim pos = 0
                Ber.Siguiente(respuesta.Item2, pos)          ' messageID
                Dim op = Ber.Siguiente(respuesta.Item2, pos)  ' protocolOp
                If op.Item1 <> etiquetaRespuesta Then Throw New LdapException(2, "Unexpected LDAP response.")
                Dim p = 0
                Dim resultado = Ber.Siguiente(op.Item2, p)
                Ber.Siguiente(op.Item2, p)                    ' matchedDN
                Dim diagnostico = Encoding.UTF8.GetString(Ber.Siguiente(op.Item2, p).Item2)
                Dim codigo = 0
                For Each b In resultado.Item2
                    codigo = codigo * 256 + b
                Next
                Return Tuple.Create(codigo, diagnostico)
            Catch ex As IOException
                Cerrar()
                Throw New LdapException(81, "The LDAP server is unavailable.", Nothing, ex)
            End Try
        End Function

        Private Sub Cerrar()
            flujo?.Dispose()
            tcp?.Close()
            flujo = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Cerrar()
        End Sub
    End Class

    ''' <summary>The few BER (X.690) encodings an LDAP bind needs.</summary>
    Friend Module Ber
        Public Function Etiqueta(tag As Integer, ParamArray partes As Byte()()) As Byte()
            Dim contenido As New List(Of Byte)
            For Each p In partes
                contenido.AddRange(p)
            Next
            Dim salida As New List(Of Byte) From {CByte(tag)}
            Dim n = contenido.Count
            If n < 128 Then
                salida.Add(CByte(n))
            Else
                Dim largo As New List(Of Byte)
                While n > 0
                    largo.Insert(0, CByte(n And &HFF))
                    n >>= 8
                End While
                salida.Add(CByte(&H80 Or largo.Count))
                salida.AddRange(largo)
            End If
            salida.AddRange(contenido)
            Return salida.ToArray()
        End Function

        Public Function Entero(valor As Integer) As Byte()
            Dim bytes As New List(Of Byte)
            Do
                bytes.Insert(0, CByte(valor And &HFF))
                valor >>= 8
            Loop While valor > 0
            If bytes(0) >= &H80 Then bytes.Insert(0, 0)
            Return Etiqueta(&H2, bytes.ToArray())
        End Function

        ''' <summary>Reads one whole element (tag, content) from the stream.</summary>
        Public Function Leer(s As Stream) As Tuple(Of Integer, Byte())
            Dim tag = LeerByte(s)
            Dim n = LeerByte(s)
            If n >= &H80 Then
                Dim cuantos = n And &H7F
                n = 0
                For i = 1 To cuantos
                    n = n * 256 + LeerByte(s)
                Next
            End If
            Dim contenido(n - 1) As Byte
            Dim leido = 0
            While leido < n
                Dim r = s.Read(contenido, leido, n - leido)
                If r <= 0 Then Throw New IOException("Connection closed by the LDAP server.")
                leido += r
            End While
            Return Tuple.Create(tag, contenido)
        End Function

        ''' <summary>The element at pos in a buffer; pos moves past it.</summary>
        Public Function Siguiente(buffer As Byte(), ByRef pos As Integer) As Tuple(Of Integer, Byte())
            Using ms As New MemoryStream(buffer, pos, buffer.Length - pos)
                Dim elemento = Leer(ms)
                pos += CInt(ms.Position)
                Return elemento
            End Using
        End Function

        Private Function LeerByte(s As Stream) As Integer
            Dim b = s.ReadByte()
            If b < 0 Then Throw New IOException("Connection closed by the LDAP server.")
            Return b
        End Function
    End Module
End Namespace
