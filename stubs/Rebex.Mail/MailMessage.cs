// Stand-in for the Rebex.Mail library (MailMessage, Attachment, AttachmentBase, AlternateView,
// MailFormat): only the members the Outlook helper calls. MIME (.eml, .mht) is read and written
// by MimeKit, .msg files are read by MsgReader and written by MsgKit.
using System;
using System.Collections.Generic;
using System.IO;
using MimeKit;
using MimeKit.Cryptography;
using OutlookStorage = MsgReader.Outlook.Storage;

namespace Rebex.Mail
{
    public enum MailFormat
    {
        Mime,
        OutlookMsg
    }

    public class AttachmentBase
    {
        internal MimeEntity m_Entity;

        // The file name from Content-Disposition or Content-Type; null when the part has none.
        public string FileName
        {
            get { return m_Entity.ContentDisposition?.FileName ?? m_Entity.ContentType.Name; }
        }

        // Writes the decoded content (an attached message as MIME text).
        public void Save(string path)
        {
            using (var stream = File.Create(path))
            {
                if (m_Entity is MimePart)
                    ((MimePart)m_Entity).Content.DecodeTo(stream);
                else if (m_Entity is MessagePart)
                    ((MessagePart)m_Entity).Message.WriteTo(stream);
                else
                    m_Entity.WriteTo(stream);
            }
        }
    }

    public class Attachment : AttachmentBase
    {
        internal Attachment(MimeEntity entity)
        {
            m_Entity = entity;
        }
    }

    // One form of the body: text/plain or text/html.
    public class AlternateView
    {
        internal string m_sText;

        internal AlternateView(string mediaType, string text)
        {
            ContentType = new System.Net.Mime.ContentType(mediaType);
            m_sText = text;
        }

        public System.Net.Mime.ContentType ContentType { get; private set; }
    }

    public class MailMessage
    {
        private MimeMessage m_Message = NewMimeMessage();
        // Inline parts the HTML body refers to by Content-ID; they are not attachments.
        private List<MimeEntity> m_LinkedResources = new List<MimeEntity>();
        private bool m_bSigned;
        private bool m_bEncrypted;

        public List<Attachment> Attachments { get; } = new List<Attachment>();
        public List<AlternateView> AlternateViews { get; } = new List<AlternateView>();

        // Reads a .msg file (found by its compound file signature, whatever the extension) or a
        // MIME message (.eml, .mht).
        public void Load(string path)
        {
            var head = new byte[8];
            using (var stream = File.OpenRead(path))
                stream.Read(head, 0, head.Length);

            m_Message = NewMimeMessage();
            m_LinkedResources.Clear();
            m_bSigned = m_bEncrypted = false;
            Attachments.Clear();
            AlternateViews.Clear();

            if (BitConverter.ToUInt64(head, 0) == 0xE11AB1A1E011CFD0)
            {
                LoadMsg(path);
            }
            else
            {
                m_Message = MimeMessage.Load(path);
                Collect(m_Message.Body);
            }
        }

        private void LoadMsg(string path)
        {
            using (var msg = new OutlookStorage.Message(path))
            {
                if (!string.IsNullOrEmpty(msg.Sender?.Email))
                    m_Message.From.Add(new MailboxAddress(msg.Sender.DisplayName, msg.Sender.Email));
                foreach (var recipient in msg.Recipients)
                {
                    var list = recipient.Type == MsgReader.Outlook.RecipientType.Cc ? m_Message.Cc
                             : recipient.Type == MsgReader.Outlook.RecipientType.Bcc ? m_Message.Bcc
                             : m_Message.To;
                    list.Add(new MailboxAddress(recipient.DisplayName, recipient.Email));
                }
                if (msg.Subject != null)
                    m_Message.Subject = msg.Subject;
                // MsgKit writes the least date for a message that has none.
                if (msg.SentOn.HasValue && msg.SentOn.Value.Year > 1)
                    m_Message.Date = msg.SentOn.Value;

                if (!string.IsNullOrEmpty(msg.BodyText))
                    AlternateViews.Add(new AlternateView("text/plain", msg.BodyText));
                if (!string.IsNullOrEmpty(msg.BodyHtml))
                    AlternateViews.Add(new AlternateView("text/html", msg.BodyHtml));

                foreach (var item in msg.Attachments)
                {
                    MimePart part;
                    var stream = new MemoryStream();
                    var file = item as OutlookStorage.Attachment;
                    if (file != null)
                    {
                        stream.Write(file.Data, 0, file.Data.Length);
                        part = new MimePart(file.MimeType ?? MimeTypes.GetMimeType(file.FileName ?? ""));
                        part.FileName = file.FileName;
                        part.ContentId = file.ContentId;
                    }
                    else
                    {
                        // An attached mail item is kept as a .msg file of its own.
                        var inner = (OutlookStorage.Message)item;
                        inner.Save(stream);
                        part = new MimePart("application/vnd.ms-outlook");
                        part.FileName = (inner.Subject ?? "message") + ".msg";
                    }
                    stream.Position = 0;
                    part.Content = new MimeContent(stream);
                    part.ContentTransferEncoding = ContentEncoding.Base64;
                    if (file != null && file.IsInline && !string.IsNullOrEmpty(file.ContentId))
                    {
                        part.ContentDisposition = new ContentDisposition(ContentDisposition.Inline);
                        m_LinkedResources.Add(part);
                    }
                    else
                    {
                        Attachments.Add(new Attachment(part));
                    }
                }
            }
        }

        // Sorts the MIME tree into body views, linked resources and attachments.
        private void Collect(MimeEntity entity)
        {
            if (entity == null)
                return;
            if (entity is MultipartSigned && ((MultipartSigned)entity).Count > 0)
            {
                m_bSigned = true;
                Collect(((MultipartSigned)entity)[0]);
                return;
            }
            var pkcs7 = entity as ApplicationPkcs7Mime;
            if (pkcs7 != null && pkcs7.SecureMimeType == SecureMimeType.SignedData)
            {
                MimeEntity content;
                using (var ctx = new TemporarySecureMimeContext())
                    pkcs7.Verify(ctx, out content);
                m_bSigned = true;
                Collect(content);
                return;
            }
            if ((pkcs7 != null && pkcs7.SecureMimeType == SecureMimeType.EnvelopedData) || entity is MultipartEncrypted)
                m_bEncrypted = true;

            var multipart = entity as Multipart;
            if (multipart != null)
            {
                foreach (var child in multipart)
                    Collect(child);
                return;
            }
            var text = entity as TextPart;
            if (text != null && !text.IsAttachment && (text.IsPlain || text.IsHtml) && FindView(text.ContentType.MimeType) == null)
            {
                AlternateViews.Add(new AlternateView(text.ContentType.MimeType, text.Text));
                return;
            }
            if (!entity.IsAttachment && !string.IsNullOrEmpty(entity.ContentId))
                m_LinkedResources.Add(entity);
            else
                Attachments.Add(new Attachment(entity));
        }

        private AlternateView FindView(string mediaType)
        {
            return AlternateViews.Find(v => string.Equals(v.ContentType.MediaType, mediaType, StringComparison.OrdinalIgnoreCase));
        }

        // A message with no headers at all (new MimeMessage() makes up a date and a Message-Id).
        private static MimeMessage NewMimeMessage()
        {
            return new MimeMessage(new List<Header>());
        }

        // Writes the message as MIME.
        public void Save(string path)
        {
            Save(path, MailFormat.Mime);
        }

        public void Save(string path, MailFormat format)
        {
            var builder = new BodyBuilder();
            builder.TextBody = FindView("text/plain")?.m_sText;
            builder.HtmlBody = FindView("text/html")?.m_sText;
            foreach (var resource in m_LinkedResources)
                builder.LinkedResources.Add(resource);
            foreach (var attachment in Attachments)
                builder.Attachments.Add(attachment.m_Entity);
            m_Message.Body = builder.ToMessageBody();

            using (var stream = File.Create(path))
            {
                if (format == MailFormat.OutlookMsg)
                {
                    var mime = new MemoryStream();
                    m_Message.WriteTo(mime);
                    mime.Position = 0;
                    MsgKit.Converter.ConvertEmlToMsg(mime, stream);
                }
                else
                {
                    m_Message.WriteTo(stream);
                }
            }
        }

        // The signed content is what was loaded; Save writes it without the signature.
        public bool IsSigned
        {
            get { return m_bSigned; }
        }

        public void RemoveSignature()
        {
            m_bSigned = false;
        }

        public bool IsEncrypted
        {
            get { return m_bEncrypted; }
        }

        // No private keys are held, so nothing can be decrypted.
        public bool CanDecrypt
        {
            // Fixed at false in this stub, whereas Rebex reports whether a private key for
            // decrypting the message is available.
            get { return false; }
        }

        public void Decrypt()
        {
            // Always throws in this stub, whereas Rebex decrypts the message with such a key.
            throw new InvalidOperationException("No private key to decrypt the message with.");
        }

        public bool HasBodyHtml
        {
            get { return FindView("text/html") != null; }
        }

        public bool HasBodyText
        {
            get { return FindView("text/plain") != null; }
        }

        // An absent body reads as an empty string.
        public string BodyHtml
        {
            get { return FindView("text/html")?.m_sText ?? ""; }
            set
            {
                var view = FindView("text/html");
                if (view == null)
                    AlternateViews.Add(new AlternateView("text/html", value));
                else
                    view.m_sText = value;
            }
        }

        public string BodyText
        {
            get { return FindView("text/plain")?.m_sText ?? ""; }
        }

        // Address lists, date and subject are Nothing when the message has none.
        public InternetAddressList From
        {
            get { return m_Message.From.Count > 0 ? m_Message.From : null; }
        }

        public InternetAddressList To
        {
            get { return m_Message.To.Count > 0 ? m_Message.To : null; }
        }

        public InternetAddressList CC
        {
            get { return m_Message.Cc.Count > 0 ? m_Message.Cc : null; }
        }

        public DateTimeOffset? Date
        {
            get { return m_Message.Headers.Contains(HeaderId.Date) ? m_Message.Date : (DateTimeOffset?)null; }
        }

        public string Subject
        {
            get { return m_Message.Subject; }
        }
    }
}
