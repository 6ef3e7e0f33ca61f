' Stand-in for the OpenPop.NET library, which no registry serves here: only the members that
' the program calls, handing on to MailKit/MimeKit for real POP3 and MIME work.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq

Namespace OpenPop.Pop3
    Public Class Pop3Client
        Implements IDisposable

        Private ReadOnly client As New MailKit.Net.Pop3.Pop3Client()

        Public Sub Connect(hostname As String, port As Integer, useSsl As Boolean)
            client.Connect(hostname, port, useSsl)
        End Sub

        Public Sub Authenticate(username As String, password As String)
            client.Authenticate(username, password)
        End Sub

        Public Function GetMessageCount() As Integer
            Return client.Count
        End Function

        Public Function GetMessageUids() As List(Of String)
            Return client.GetMessageUids().ToList()
        End Function

        ''' <summary>Message numbers are counted from 1, as in POP3.</summary>
        Public Function GetMessage(messageNumber As Integer) As OpenPop.Mime.Message
            Return New OpenPop.Mime.Message(client.GetMessage(messageNumber - 1))
        End Function

        Public Sub Disconnect()
            If client.IsConnected Then client.Disconnect(True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            client.Dispose()
        End Sub
    End Class
End Namespace

Namespace OpenPop.Mime
    Public Class Message
        Public ReadOnly Property Headers As Header.MessageHeader
        Private ReadOnly mime As MimeKit.MimeMessage

        Public Sub New(mime As MimeKit.MimeMessage)
            Me.mime = mime
            Headers = New Header.MessageHeader(mime)
        End Sub

        Public Function FindAllAttachments() As List(Of MessagePart)
            Return mime.Attachments.OfType(Of MimeKit.MimePart)().Select(Function(p) New MessagePart(p)).ToList()
        End Function
    End Class

    Public Class MessagePart
        Public ReadOnly Property FileName As String
        Public ReadOnly Property Body As Byte()

        Public Sub New(part As MimeKit.MimePart)
            FileName = If(part.FileName, "")
            Using ms As New MemoryStream()
                If part.Content IsNot Nothing Then part.Content.DecodeTo(ms)
                Body = ms.ToArray()
            End Using
        End Sub
    End Class
End Namespace

Namespace OpenPop.Mime.Header
    Public Class MessageHeader
        Public ReadOnly Property From As RfcMailAddress
        Public ReadOnly Property DateSent As DateTime

        Public Sub New(mime As MimeKit.MimeMessage)
            From = New RfcMailAddress(mime.From.Mailboxes.FirstOrDefault())
            DateSent = mime.Date.UtcDateTime
        End Sub
    End Class

    Public Class RfcMailAddress
        Public ReadOnly Property Address As String
        Public ReadOnly Property DisplayName As String

        Public Sub New(mailbox As MimeKit.MailboxAddress)
            Address = If(mailbox?.Address, "")
            DisplayName = If(mailbox?.Name, "")
        End Sub

        ''' <summary>"Name &lt;address&gt;" when there is a display name, else the bare address.</summary>
        Public Overrides Function ToString() As String
            If DisplayName = "" Then Return Address
            Return """" & DisplayName & """ <" & Address & ">"
        End Function
    End Class
End Namespace
