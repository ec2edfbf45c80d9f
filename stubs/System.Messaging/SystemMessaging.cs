// Stand-in for System.Messaging (MSMQ private queues): Mono's System.Messaging throws
// NotImplementedException for GetMessageEnumerator2 and GetAllMessages and FormatException for
// "FormatName:Direct=TCP:" paths. Each private queue is a folder under a root shared by both
// services on this machine: the appSetting MessageQueueRoot, else the environment variable
// ICDAS_MSMQ_ROOT, else /tmp/icdas-msmq. A message is a file holding its label and body; the
// paths ".\private$\NAME" and "FormatName:Direct=TCP:host\private$\NAME" name the same queue.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace System.Messaging
{
    public enum MessageQueueAccessRights { WriteMessage = 4 }

    public enum AccessControlEntryType { Allow = 1, Set = 2, Deny = 3, Revoke = 4 }

    public enum MessageQueueErrorCode { QueueNotFound = -1072824317, AccessDenied = -1072824283, MessageNotFound = -1072824184 }

    public class MessageQueueException : Exception
    {
        public MessageQueueException(MessageQueueErrorCode code, string message) : base(message)
        {
            MessageQueueErrorCode = code;
        }

        public MessageQueueErrorCode MessageQueueErrorCode { get; }
    }

    public class XmlMessageFormatter
    {
        /// <summary>
        /// The type names are ignored here, since Send and Read keep every body as text.
        /// </summary>
        public XmlMessageFormatter(string[] targetTypeNames)
        {
        }
    }

    public class Message
    {
        public string Label { get; set; } = string.Empty;
        public object Body { get; set; }
        public object Formatter { get; set; }
        public string Id { get; internal set; } = string.Empty;
    }

    public class MessageQueue : IDisposable
    {
        public MessageQueue()
        {
        }

        public MessageQueue(string path)
        {
            Path = path;
        }

        public string Path { get; set; }

        private static string Root
        {
            get { return ConfigurationManager.AppSettings["MessageQueueRoot"] ?? Environment.GetEnvironmentVariable("ICDAS_MSMQ_ROOT") ?? "/tmp/icdas-msmq"; }
        }

        private static string Folder(string path)
        {
            int at = path.LastIndexOf("private$", StringComparison.OrdinalIgnoreCase);
            string name = path.Substring(at < 0 ? 0 : at + "private$".Length).Trim('\\', '/');
            return System.IO.Path.Combine(Root, name.ToUpperInvariant());
        }

        private string ExistingFolder()
        {
            string folder = Folder(Path);
            if (!Directory.Exists(folder)) throw new MessageQueueException(MessageQueueErrorCode.QueueNotFound, "The queue does not exist: " + Path);
            return folder;
        }

        public static bool Exists(string path)
        {
            return Directory.Exists(Folder(path));
        }

        public static MessageQueue Create(string path)
        {
            Directory.CreateDirectory(Folder(path));
            return new MessageQueue(path);
        }

        /// <summary>
        /// An empty body, so no permission is recorded; real MSMQ adds the access control entry to
        /// the queue.
        /// </summary>
        public void SetPermissions(string user, MessageQueueAccessRights rights, AccessControlEntryType entryType)
        {
        }

        /// <summary>Writes the message under a name that sorts after the ones before it.</summary>
        public void Send(object obj)
        {
            Message message = obj as Message ?? new Message { Body = obj };
            string folder = ExistingFolder();
            string id = DateTime.UtcNow.Ticks.ToString("D19") + "_" + Guid.NewGuid().ToString("N");
            string temp = System.IO.Path.Combine(folder, id + ".tmp");
            // The body is stored as its Convert.ToString text and Message.Formatter is never read,
            // so Read gives the body back as a string; real MSMQ serializes the body with the
            // message's formatter.
            new XElement("Message", new XElement("Label", message.Label), new XElement("Body", Convert.ToString(message.Body))).Save(temp);
            File.Move(temp, System.IO.Path.Combine(folder, id + ".msg"));
        }

        private IEnumerable<string> Files()
        {
            return Directory.GetFiles(ExistingFolder(), "*.msg").OrderBy(f => f, StringComparer.Ordinal);
        }

        internal static Message Read(string file)
        {
            XElement xml = XElement.Load(file);
            return new Message { Id = System.IO.Path.GetFileNameWithoutExtension(file), Label = (string)xml.Element("Label"), Body = (string)xml.Element("Body") };
        }

        public Message[] GetAllMessages()
        {
            return Files().Select(Read).ToArray();
        }

        public MessageEnumerator GetMessageEnumerator()
        {
            return new MessageEnumerator(Files().ToList());
        }

        /// <summary>
        /// Returns the same enumerator as GetMessageEnumerator, over the files present at this
        /// call, so messages sent later are not seen; the real GetMessageEnumerator2 gives a
        /// dynamic enumerator.
        /// </summary>
        public MessageEnumerator GetMessageEnumerator2()
        {
            return GetMessageEnumerator();
        }

        public void Close()
        {
        }

        public void Dispose()
        {
        }
    }

    public class MessageEnumerator : IDisposable
    {
        private readonly List<string> files;
        private int index = -1;

        internal MessageEnumerator(List<string> files)
        {
            this.files = files;
        }

        public Message Current
        {
            get { return MessageQueue.Read(files[index]); }
        }

        public bool MoveNext()
        {
            while (++index < files.Count)
                if (File.Exists(files[index])) return true;
            return false;
        }

        /// <summary>Removes the current message; the next MoveNext stands on the one after it.</summary>
        public void RemoveCurrent()
        {
            File.Delete(files[index]);
            files.RemoveAt(index--);
        }

        public void Close()
        {
        }

        public void Dispose()
        {
        }
    }
}
