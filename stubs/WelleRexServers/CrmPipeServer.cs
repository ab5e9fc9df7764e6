// Stand-in for the CRM of the DRARODOR host, reached by the add-in over the named pipe "drarodor.crm.<user>".
// It answers "Main.SearchContact" ({ "SearchValue":"<mail address>" }) from its own contact data (data folder file
// crm_contacts.txt, lines "address;name;company") with header "OK" and the contact it opened, or "NotFound".
// Messages on the pipe: int32 header length, UTF-8 header, int32 content length, content bytes (little endian).
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace WelleRexServers
{
    /// <summary>
    /// Serves the contact search over a named pipe. Start creates the first pipe instance and a
    /// background accept loop; after each connection, the loop opens a fresh instance before
    /// handing the connected one to a thread-pool worker. Each worker reads one length-prefixed
    /// request, answers it from the contact list under a lock, records a match in OpenedContacts
    /// and closes the pipe. Dispose sets the stop flag and connects once itself, so the blocked
    /// WaitForConnection returns and the loop ends.
    /// </summary>
    public class CrmContact
    {
        public string Email { get; set; }
        public string Name { get; set; }
        public string Company { get; set; }
    }

    public class CrmPipeServer : IDisposable
    {
        private readonly object m_lock = new object();
        private readonly List<CrmContact> m_contacts = new List<CrmContact>();
        private Thread m_thread;
        private volatile bool m_stop;

        public string PipeName { get; }
        /// <summary>Contacts the CRM has opened, in order.</summary>
        public List<CrmContact> OpenedContacts { get; } = new List<CrmContact>();

        /// <summary>user Nothing: the current account name, as the add-in builds it.</summary>
        public CrmPipeServer(string dataFolder = null, string user = null)
        {
            PipeName = "drarodor.crm." + (user ?? System.Security.Principal.WindowsIdentity.GetCurrent().Name);
            var file = dataFolder == null ? null : Path.Combine(dataFolder, "crm_contacts.txt");
            if (file != null && File.Exists(file))
                foreach (var line in File.ReadAllLines(file, Encoding.UTF8))
                {
                    var p = line.Split(';');
                    if (p.Length >= 2) AddContact(p[0], p[1], p.Length > 2 ? p[2] : "");
                }
        }

        public void AddContact(string email, string name, string company)
        {
            lock (m_lock) m_contacts.Add(new CrmContact { Email = email.Trim(), Name = name.Trim(), Company = company.Trim() });
        }

        public void Start()
        {
            var first = NewInstance();
            m_thread = new Thread(() => Loop(first)) { IsBackground = true, Name = "CrmPipeServer" };
            m_thread.Start();
        }

        private NamedPipeServerStream NewInstance() =>
            new NamedPipeServerStream(PipeName, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances, PipeTransmissionMode.Byte, PipeOptions.None);

        private void Loop(NamedPipeServerStream listening)
        {
            while (!m_stop)
            {
                try { listening.WaitForConnection(); }
                catch (Exception) { return; }
                var connected = listening;
                // A new instance keeps the pipe open while the connected one is served.
                listening = NewInstance();
                if (m_stop)
                {
                    connected.Dispose();
                    break;
                }
                ThreadPool.QueueUserWorkItem(_ => Serve(connected));
            }
            listening.Dispose();
        }

        private void Serve(NamedPipeServerStream stream)
        {
            using (stream)
            {
                try
                {
                    var request = ReadMessage(stream);
                    if (request == null) return; // availability probe: connect and close
                    var reply = Answer(request.Value.header, Encoding.UTF8.GetString(request.Value.content));
                    WriteMessage(stream, reply.header, Encoding.UTF8.GetBytes(reply.text));
                    stream.Flush();
                }
                catch (IOException) { }
            }
        }

        private (string header, string text) Answer(string header, string content)
        {
            if (header != "Main.SearchContact") return ("Error", "unknown command " + header);
            string value;
            try { value = (string)JObject.Parse(content)["SearchValue"]; }
            catch (JsonException ex) { return ("Error", ex.Message); }
            lock (m_lock)
            {
                var contact = m_contacts.FirstOrDefault(c => string.Equals(c.Email, value?.Trim(), StringComparison.OrdinalIgnoreCase));
                if (contact == null) return ("NotFound", $"Kein Kontakt zu {value} gefunden");
                OpenedContacts.Add(contact);
                return ("OK", JsonConvert.SerializeObject(contact));
            }
        }

        /// <summary>null when the client closed before sending anything.</summary>
        private static (string header, byte[] content)? ReadMessage(Stream s)
        {
            var headerBytes = ReadBlock(s, true);
            if (headerBytes == null) return null;
            return (Encoding.UTF8.GetString(headerBytes), ReadBlock(s, false));
        }

        private static byte[] ReadBlock(Stream s, bool mayEnd)
        {
            var len = ReadExact(s, 4, mayEnd);
            if (len == null) return null;
            return ReadExact(s, BitConverter.ToInt32(len, 0), false);
        }

        private static byte[] ReadExact(Stream s, int count, bool mayEnd)
        {
            var buf = new byte[count];
            var read = 0;
            while (read < count)
            {
                int n;
                try { n = s.Read(buf, read, count - read); }
                catch (IOException) when (mayEnd && read == 0) { return null; }
                if (n == 0)
                {
                    if (mayEnd && read == 0) return null;
                    throw new IOException("pipe closed inside a message");
                }
                read += n;
            }
            return buf;
        }

        private static void WriteMessage(Stream s, string header, byte[] content)
        {
            var h = Encoding.UTF8.GetBytes(header);
            s.Write(BitConverter.GetBytes(h.Length), 0, 4);
            s.Write(h, 0, h.Length);
            s.Write(BitConverter.GetBytes(content.Length), 0, 4);
            s.Write(content, 0, content.Length);
        }

        public void Dispose()
        {
            m_stop = true;
            try
            {
                // Wakes the accept loop so it can end.
                using (var c = new NamedPipeClientStream(".", PipeName, PipeDirection.InOut)) c.Connect(500);
            }
            catch (Exception) { }
            m_thread?.Join(2000);
        }
    }
}
