' Stand-in for the POP3 client library's RxMailMessage (see README.md, "Stand-ins"): a received mail as a
' System.Net.Mail.MailMessage, filled from MimeKit's parse. A text part's Body holds its decoded content one
' character per byte (the ANSI code page that VB's Asc turns back into those bytes), to be read with
' BodyEncoding, the part's charset; the parts of a multipart, or an attached mail's body, are its Entities.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports MimeKit

Namespace Pop3

    Public Class RxMailMessage
        Inherits MailMessage

        Public Property DeliveryDate As Date
        Public Property ContentType As System.Net.Mime.ContentType
        Public Property Entities As New List(Of RxMailMessage)

        ' A whole mail: its headers, attachments and body
        Public Sub New(ByVal message As MimeMessage)
            Me.New(message.Body)
            Subject = If(message.Subject, "")
            For Each mailbox As MailboxAddress In message.From.Mailboxes.Take(1)
                From = New MailAddress(mailbox.Address, mailbox.Name)
            Next
            For Each mailbox As MailboxAddress In message.To.Mailboxes
                [To].Add(New MailAddress(mailbox.Address, mailbox.Name))
            Next
            DeliveryDate = message.Date.LocalDateTime
            For Each attachment As MimeEntity In message.Attachments
                Dim content As New MemoryStream
                If TypeOf attachment Is MimePart Then
                    DirectCast(attachment, MimePart).Content.DecodeTo(content)
                Else
                    DirectCast(attachment, MessagePart).Message.WriteTo(content)
                End If
                content.Position = 0
                Attachments.Add(New Attachment(content, If(attachment.ContentDisposition?.FileName, "attachment")))
            Next
        End Sub

        ' One MIME entity
        Public Sub New(ByVal entity As MimeEntity)
            Subject = ""
            Body = ""
            ContentType = New System.Net.Mime.ContentType(entity.ContentType.MimeType)
            If TypeOf entity Is Multipart Then
                For Each part As MimeEntity In DirectCast(entity, Multipart)
                    Entities.Add(New RxMailMessage(part))
                Next
            ElseIf TypeOf entity Is MessagePart Then
                Entities.Add(New RxMailMessage(DirectCast(entity, MessagePart).Message.Body))
            ElseIf TypeOf entity Is TextPart Then
                Dim content As New MemoryStream
                DirectCast(entity, TextPart).Content.DecodeTo(content)
                Body = Encoding.GetEncoding(CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(content.ToArray)
                BodyEncoding = If(entity.ContentType.CharsetEncoding, Encoding.UTF8)
            End If
        End Sub

    End Class

End Namespace
