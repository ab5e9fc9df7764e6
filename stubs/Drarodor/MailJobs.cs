// Stand-in for DRARODORMailJob.exe (the ERP's mail jobs) and DRARODOREmailReminderAnzeige.exe (the ERP's
// e-mail reminder overview).
// DRARODORMailJob --mode=startup|frequent --resultPath=f: takes the jobs queued as XML files in
// StandInData/MailJobs/ (attribute Lauf = startup, frequent or immer), writes them as the MailJobs XML the Outlook
// add-in sends (ID, RECEIVER, CC, BCC, SUBJECT, BODY, HTMLFILE, MAILJOBTYPE, EMAILDATAXMLFILEPATH; for status mails
// the order data file MailJobOrderData computed from the order in Stammdaten.xml) and moves the jobs to
// MailJobs/Erledigt/. --mode=saveDemo --File=f files the demo mail under MailJobs/Demo/.
// DRARODOREmailReminderAnzeige /CheckFiltered:1 lists the reminders of <ServerPath>/WelleRex/DRARODOREmailReminder,
// with CheckFiltered:1 only those of the user's own addresses (WelleRexEmailReminderAddresses.xml).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace DRARODOR.StandIn
{
    internal sealed class MailJobs
    {
        private readonly StandInEnvironment _env;

        public MailJobs(StandInEnvironment env)
        {
            _env = env;
        }

        private string QueueFolder => Path.Combine(_env.DataFolder, "MailJobs");

        public int Run()
        {
            string mode = (_env.Value("mode") ?? "").ToLowerInvariant();
            if (mode == "savedemo") return SaveDemo();
            if (mode != "startup" && mode != "frequent")
            {
                _env.Log("unbekannter Modus " + mode);
                return 1;
            }
            string resultPath = StandInEnvironment.NativePath(_env.Value("resultPath"));
            if (string.IsNullOrEmpty(resultPath))
            {
                _env.Log("kein resultPath");
                return 1;
            }
            ErpData data = ErpData.Load(_env);
            Directory.CreateDirectory(QueueFolder);
            var mails = new List<XElement>();
            var taken = new List<string>();
            foreach (string file in Directory.GetFiles(QueueFolder, "*.xml").OrderBy(f => f, StringComparer.Ordinal))
            {
                XElement job = XDocument.Load(file).Root;
                string run = ((string)job.Attribute("Lauf") ?? "immer").ToLowerInvariant();
                if (run != "immer" && run != mode) continue;
                int id = NextId();
                mails.Add(StatusOrPlainMail(job, id, data));
                taken.Add(file);
            }
            Messenger.WriteXml(resultPath, new XElement("MailJobs", mails));
            string done = Path.Combine(QueueFolder, "Erledigt");
            Directory.CreateDirectory(done);
            foreach (string file in taken)
                File.Move(file, Path.Combine(done, DateTime.Now.ToString("yyyyMMdd_HHmmss_") + Path.GetFileName(file)));
            _env.Log($"{resultPath}: {mails.Count} Mailjob(s) {string.Join(", ", taken.Select(Path.GetFileName))}");
            return 0;
        }

        private XElement StatusOrPlainMail(XElement job, int id, ErpData data)
        {
            string type = (string)job.Attribute("Art") ?? "Email";
            string receiver = (string)job.Element("Empfaenger") ?? "";
            string htmlFile = (string)job.Element("HtmlDatei") ?? "";
            string dataFile = "";
            if (type.Equals("StatusEmail", StringComparison.OrdinalIgnoreCase))
            {
                Order order = data.Orders.FirstOrDefault(o => o.No == ((string)job.Attribute("Auftrag") ?? ""));
                Partner customer = order == null ? null : data.FindPartner(false, order.Customer);
                Contact contact = customer?.Contacts.FirstOrDefault();
                if (receiver.Length == 0) receiver = contact?.Email ?? customer?.Emails.FirstOrDefault() ?? "";
                dataFile = Path.Combine(_env.TempFolder, $"MailJobOrderData_{id}.xml");
                Messenger.WriteXml(dataFile, OrderData(job, order, customer, contact, receiver, data));
            }
            if (htmlFile.Length > 0) htmlFile = Path.GetFullPath(_env.DataPath(htmlFile));
            return new XElement("MailJob",
                new XElement("ID", id),
                new XElement("RECEIVER", receiver),
                new XElement("CC", (string)job.Element("Cc") ?? ""),
                new XElement("BCC", (string)job.Element("Bcc") ?? ""),
                new XElement("SUBJECT", (string)job.Element("Betreff") ?? ""),
                new XElement("BODY", (string)job.Element("Text") ?? ""),
                new XElement("HTMLFILE", htmlFile),
                new XElement("MAILJOBTYPE", type),
                new XElement("EMAILDATAXMLFILEPATH", dataFile));
        }

        /// <summary>The order data of a status mail (root MailJobOrderData), taken from the order and its customer.</summary>
        private static XElement OrderData(XElement job, Order order, Partner customer, Contact contact, string receiver, ErpData data)
        {
            // Quantity is read as text in the reader's culture, LSQuantity as an XML number.
            string Number(double d) => d.ToString("0.##", CultureInfo.CurrentCulture);
            return new XElement("MailJobOrderData",
                new XElement("OrderNoRep", order?.No ?? ""),
                new XElement("OrderYear", order?.Year ?? 0),
                new XElement("OrderOfferType", order?.Type ?? ""),
                new XElement("OrderSerialNo", order?.SerialNo ?? 0),
                new XElement("StatusCode", (string)job.Element("StatusCode") ?? order?.Status ?? ""),
                new XElement("StatusDescription", (string)job.Element("StatusText") ?? order?.StatusText ?? ""),
                new XElement("EntryDate", DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss")),
                new XElement("LanguageCode", data.LanguageId),
                new XElement("Salutation", contact?.Salutation.Length > 0 ? contact.Salutation : customer?.Salutation ?? ""),
                new XElement("JobDescription", order == null ? "" : $"{order.Type} {order.No}"),
                new XElement("CustomerOrderNo", order?.CustomerOrderNo ?? ""),
                new XElement("CustomerOrderDate", order?.CustomerOrderDate ?? ""),
                new XElement("RecipientEmail", receiver),
                new XElement("UserCode", data.UserId),
                new XElement("UserName", data.UserName),
                new XElement("UserEmail", data.UserEmail),
                new XElement("UserPhone", data.UserPhone),
                new XElement("DeliveryAddressFull", customer == null ? "" : $"{customer.Name1}, {customer.Street}, {customer.PostCode} {customer.City}"),
                new XElement("DeadlineDescription", order?.DeliveryDate ?? ""),
                new XElement("ReminderStep", (string)job.Element("Erinnerungsstufe") ?? "0"),
                new XElement("ContactPersonName1", contact?.Name ?? ""),
                new XElement("ContactPersonName2", customer?.Contacts.Skip(1).FirstOrDefault()?.Name ?? ""),
                new XElement("ContactPersonEmail", contact?.Email ?? ""),
                new XElement("Positions", (order?.Positions ?? new List<OrderPosition>()).Select(p => new XElement("Position",
                    new XElement("ArticleCode", p.Article),
                    new XElement("ArticleName", p.Name),
                    new XElement("Quantity", Number(p.Quantity)),
                    new XElement("LSQuantity", p.Delivered.ToString(CultureInfo.InvariantCulture))))));
        }

        private int NextId()
        {
            string counter = Path.Combine(QueueFolder, "Zaehler.txt");
            int id = File.Exists(counter) && int.TryParse(File.ReadAllText(counter).Trim(), out int last) ? last + 1 : 1;
            File.WriteAllText(counter, id.ToString(CultureInfo.InvariantCulture));
            return id;
        }

        private int SaveDemo()
        {
            string file = StandInEnvironment.NativePath(_env.Value("File"));
            if (string.IsNullOrEmpty(file) || !File.Exists(file))
            {
                _env.Log("Demo-Mail nicht gefunden: " + file);
                return 1;
            }
            string folder = Path.Combine(QueueFolder, "Demo");
            Directory.CreateDirectory(folder);
            string target = Path.Combine(folder, DateTime.Now.ToString("yyyyMMdd_HHmmssfff_") + Path.GetFileName(file));
            File.Copy(file, target, true);
            _env.Log("Demo-Mail gespeichert: " + target);
            return 0;
        }
    }

    internal sealed class ReminderOverview
    {
        private readonly StandInEnvironment _env;

        public ReminderOverview(StandInEnvironment env)
        {
            _env = env;
        }

        public int Run()
        {
            ErpData data = ErpData.Load(_env);
            bool filtered = _env.Value("CheckFiltered") == "1";
            string folder = string.IsNullOrWhiteSpace(data.ServerPath) ? "" :
                Path.Combine(Path.GetFullPath(_env.DataPath(data.ServerPath)), "WelleRex", "DRARODOREmailReminder");
            List<string> own = OwnAddresses();
            var lines = new List<string>();
            int all = 0;
            if (folder.Length > 0 && Directory.Exists(folder))
                foreach (string file in Directory.GetFiles(folder, "*.xml").OrderBy(f => f, StringComparer.Ordinal))
                {
                    XElement r;
                    try { r = XDocument.Load(file).Root; }
                    catch (System.Xml.XmlException) { continue; }
                    if (r == null || r.Name != "EmailReminderSettings") continue;
                    all++;
                    string sender = (string)r.Element("SenderAddress") ?? "";
                    string recipient = (string)r.Element("RecipientAddress") ?? "";
                    if (filtered && !own.Any(a => a.Equals(sender, StringComparison.OrdinalIgnoreCase) || a.Equals(recipient, StringComparison.OrdinalIgnoreCase)))
                        continue;
                    string next = string.Join(" ", (r.Element("NextReminderDate")?.DescendantNodes().OfType<XText>() ?? Enumerable.Empty<XText>()).Select(t => t.Value.Trim()));
                    lines.Add($"{next}  {(string)r.Element("EmailSubject")}  ({sender} -> {recipient})");
                }
            var text = new StringBuilder();
            text.AppendLine(filtered ? "Wiedervorlagen der eigenen Adressen: " + string.Join(", ", own) : "Alle Wiedervorlagen");
            text.AppendLine();
            foreach (string line in lines) text.AppendLine(line);
            if (lines.Count == 0) text.AppendLine("Keine Wiedervorlagen.");
            _env.Log($"{lines.Count} von {all} Wiedervorlagen{(filtered ? " (gefiltert)" : "")} angezeigt");
            StandInUi.ShowView(_env, "E-Mail-Wiedervorlagen", text.ToString());
            return 0;
        }

        /// <summary>The account and last recipient addresses the Outlook add-in leaves in the DRARODOR folder.</summary>
        private List<string> OwnAddresses()
        {
            string file = Path.Combine(_env.BaseFolder, "WelleRexEmailReminderAddresses.xml");
            if (!File.Exists(file)) return new List<string>();
            return XDocument.Load(file).Descendants("account_address").Select(e => e.Value.Trim()).Where(a => a.Length > 0).ToList();
        }
    }
}
