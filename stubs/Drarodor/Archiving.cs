// Stand-in for DRARODOROutlookArchivierung.exe and DRARODOROutlookNachArchivierung.exe: the ERP's e-mail archive.
// Reads the mail XML the add-ins write (root DRARODORSimpleEmailArchiving, one mail or data_of_emails), finds the
// customer or supplier by the mail's addresses, files the mail's files into StandInData/Archiv/<name>/ (index
// Archiv.csv), remembers mails archived before sending (archive_option 2) in Archiv/Vormerkungen.csv until their
// files come (archive_option 3), writes the result_file (mail_archive_result …) and returns the result of the
// (first) mail as exit code: 2 archived, 1 ignored (no customer/supplier found), 5 ignored (no outside address),
// 3 cancelled (send is cancelled), plus 16 when the partner is marked for follow-up (Wiedervorlage="1").
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace DRARODOR.StandIn
{
    internal sealed class Archiving
    {
        private const int Ignored = 1, Archived = 2, Cancelled = 3, NoOutsideAddress = 5, FollowUpFlag = 16;

        private readonly StandInEnvironment _env;
        private readonly ErpData _data;

        public Archiving(StandInEnvironment env)
        {
            _env = env;
            _data = ErpData.Load(env);
        }

        private string ArchiveFolder => Path.Combine(_env.DataFolder, "Archiv");
        private string PendingFile => Path.Combine(ArchiveFolder, "Vormerkungen.csv");

        public int Run()
        {
            string dataFile = StandInEnvironment.NativePath(_env.Value("email_data"));
            if (string.IsNullOrEmpty(dataFile) || !File.Exists(dataFile))
            {
                _env.Log("keine E-Mail-Daten: " + dataFile);
                return 0;
            }
            XElement root = XDocument.Load(dataFile).Root;
            string userAddress = (string)root.Element("user")?.Element("address") ?? "";
            int batchType = (int?)ToLong((string)root.Element("multi_email_archiving_type")) ?? 0;
            bool useUserTaskOfFirst = (string)root.Element("use_user_task_of_first_email") == "1";
            List<XElement> mails = root.Element("data_of_emails")?.Elements("data_of_email").ToList() ?? new List<XElement> { root };

            var results = new List<XElement>();
            bool breakAll = false, useDataOfFirst = false;
            int exitCode = 0;
            foreach (XElement mail in mails)
            {
                var (value, partner, order) = ArchiveOne(mail, userAddress);
                if (results.Count == 0) exitCode = value;
                if (value == Cancelled && batchType != 0) breakAll = true;
                if (batchType == 2 && (string)mail.Element("first_email") == "1" && (value & ~FollowUpFlag) == Archived) useDataOfFirst = true;
                results.Add(new XElement("mail_archive_result",
                    new XElement("email_id", (string)mail.Element("email_id") ?? ""),
                    new XElement("result_value", value),
                    new XElement("order_no_rep", order?.No ?? ""),
                    new XElement("order_offer_type", order?.Type ?? ""),
                    new XElement("order_serial_no", order?.SerialNo ?? 0),
                    new XElement("order_year", order?.Year ?? 0),
                    new XElement("customer_code", partner != null && !partner.IsSupplier ? ToLong(partner.No) ?? 0 : 0),
                    new XElement("customer_name", partner != null && !partner.IsSupplier ? partner.Name1 : ""),
                    new XElement("supplier_serial_no", partner != null && partner.IsSupplier ? ToLong(partner.No) ?? 0 : 0),
                    new XElement("supplier_name", partner != null && partner.IsSupplier ? partner.Name1 : ""),
                    new XElement("cus_sup_type", partner == null ? "" : partner.IsSupplier ? "L" : "K"),
                    new XElement("create_user_task", (string)mail.Element("create_user_task") == "1" ? 1 : 0)));
            }
            string resultFile = StandInEnvironment.NativePath((string)root.Element("result_file"));
            if (!string.IsNullOrEmpty(resultFile))
                Messenger.WriteXml(resultFile, new XElement("DRARODORSimpleEmailArchivingResult",
                    new XElement("break_all", breakAll ? 1 : 0),
                    new XElement("use_data_of_first_email", useDataOfFirst ? 1 : 0),
                    new XElement("use_user_task_of_first_email", useUserTaskOfFirst ? 1 : 0),
                    new XElement("mail_archive_results", results)));
            _env.Log($"{mails.Count} E-Mail(s), Ergebnis {exitCode}" + (string.IsNullOrEmpty(resultFile) ? "" : ", Ergebnisdatei " + resultFile));
            return exitCode;
        }

        private (int Value, Partner Partner, Order Order) ArchiveOne(XElement mail, string userAddress)
        {
            string emailId = (string)mail.Element("email_id") ?? "";
            string subject = (string)mail.Element("subject") ?? "";
            int option = (int?)ToLong((string)mail.Element("archive_option")) ?? 1;
            Order order = _data.FindOrderInText(subject) ?? _data.Orders.FirstOrDefault(o => o.No.Length > 0 && o.No == (string)mail.Element("order_no_rep"));

            // Mails archived before sending carry their customer/supplier when their files come afterwards.
            Partner partner = TakePending(emailId, option == 3);
            bool wasPending = partner != null;
            if (partner == null)
            {
                long presetCustomer = ToLong((string)mail.Element("customer_code")) ?? 0;
                long presetSupplier = ToLong((string)mail.Element("supplier_serial_no")) ?? 0;
                if (presetCustomer > 0) partner = _data.FindPartner(false, presetCustomer.ToString());
                else if (presetSupplier > 0) partner = _data.FindPartner(true, presetSupplier.ToString());
            }
            if (partner == null)
            {
                List<string> outside = OutsideAddresses(mail, userAddress);
                if (outside.Count == 0)
                {
                    _env.Log($"\"{subject}\": keine externe Adresse, ignoriert");
                    return (NoOutsideAddress, null, order);
                }
                List<Partner> found = _data.FindPartners(outside, false);
                if (order != null)
                    found = found.OrderBy(p => p.IsSupplier || p.No != order.Customer ? 1 : 0).ToList();
                if (found.Count == 0)
                {
                    _env.Log($"\"{subject}\": zu {string.Join(", ", outside)} keine Adresse gefunden, ignoriert");
                    return (Ignored, null, order);
                }
                var entries = found.Select(p => new ChoiceEntry<Partner>(p, p.Display, p.No, p.Name1)).ToList();
                ChoiceEntry<Partner> chosen = StandInUi.ChooseOne(_env, "Adresse für die Archivierung: " + subject, entries, false);
                if (chosen == null)
                {
                    _env.Log($"\"{subject}\": Archivierung abgebrochen");
                    return (Cancelled, null, order);
                }
                partner = chosen.Value;
            }

            if (option == 2)
            {
                if (!wasPending) AddPending(emailId, partner, subject);
            }
            else
                FileMail(mail, partner, subject, emailId);
            int value = Archived | (partner.FollowUp ? FollowUpFlag : 0);
            _env.Log($"\"{subject}\": {partner.Display}{(option == 2 ? " vorgemerkt" : " archiviert")}{(order != null ? ", Vorgang " + order.No : "")}, Ergebnis {value}");
            return (value, partner, order);
        }

        /// <summary>Sender and recipients without the user's address and the addresses of the archive settings.</summary>
        private List<string> OutsideAddresses(XElement mail, string userAddress)
        {
            var addresses = new List<string>();
            XElement sender = mail.Element("sender");
            if (sender != null) addresses.Add((string)sender.Element("address") ?? "");
            foreach (XElement r in mail.Element("recipients")?.Elements("recipient") ?? Enumerable.Empty<XElement>())
                addresses.Add((string)r.Element("address") ?? "");
            List<Regex> own = OwnPatterns();
            return addresses.Select(a => a.Trim()).Where(a => a.Contains("@"))
                .Where(a => !a.Equals(userAddress, StringComparison.OrdinalIgnoreCase))
                .Where(a => !own.Any(p => p.IsMatch(a)))
                .Distinct(StringComparer.OrdinalIgnoreCase).ToList();
        }

        /// <summary>Patterns like *@firma.* from DRARODORArchiv_EmailAddrOwn.ini and …NoAutoDetect.ini (the add-ins' archive settings).</summary>
        private List<Regex> OwnPatterns()
        {
            var patterns = new List<Regex>();
            foreach (string name in new[] { "DRARODORArchiv_EmailAddrOwn.ini", "DRARODORArchiv_EmailAddrNoAutoDetect.ini" })
            {
                string file = Path.Combine(_env.BaseFolder, name);
                if (!File.Exists(file)) continue;
                foreach (string entry in File.ReadAllText(file).Split(new[] { '\r', '\n', ';', ',', ' ' }, StringSplitOptions.RemoveEmptyEntries))
                    patterns.Add(new Regex("^" + Regex.Escape(entry.Trim()).Replace("\\*", ".*").Replace("\\?", ".") + "$", RegexOptions.IgnoreCase));
            }
            return patterns;
        }

        /// <summary>Copies the mail's files into Archiv/&lt;name&gt;/ and adds a line to its Archiv.csv.</summary>
        private void FileMail(XElement mail, Partner partner, string subject, string emailId)
        {
            string folder = Path.Combine(ArchiveFolder, partner.FolderName);
            Directory.CreateDirectory(folder);
            string stamp = DateTime.Now.ToString("yyyyMMdd_HHmmssfff");
            string baseName = stamp + "_" + ErpData.SafeFileName(subject.Length > 40 ? subject.Substring(0, 40) : subject);
            var copied = new List<string>();
            foreach (var (element, suffix) in new[] { ("msg_file", ".msg"), ("html_file", ".html"), ("body_file", "_body.txt"),
                                                      ("msg_file_less_att", "_ohne_Anhang.msg"), ("html_file_less_att", "_ohne_Anhang.html") })
            {
                string source = StandInEnvironment.NativePath((string)mail.Element(element));
                if (string.IsNullOrEmpty(source) || !File.Exists(source)) continue;
                string target = Path.Combine(folder, baseName + suffix);
                File.Copy(source, target, true);
                copied.Add(Path.GetFileName(target));
            }
            if (copied.Count == 0 && mail.Element("body") != null)
            {
                string target = Path.Combine(folder, baseName + "_body.txt");
                File.WriteAllText(target, (string)mail.Element("body"), new UTF8Encoding(false));
                copied.Add(Path.GetFileName(target));
            }
            string sender = (string)mail.Element("sender")?.Element("address") ?? "";
            string line = string.Join(";", new[] { (string)mail.Element("send_datetime") ?? "", subject, sender, emailId, string.Join(",", copied) }
                .Select(x => x.Replace(";", ",").Replace("\r", " ").Replace("\n", " ")));
            File.AppendAllText(Path.Combine(folder, "Archiv.csv"), line + Environment.NewLine, new UTF8Encoding(false));
        }

        private void AddPending(string emailId, Partner partner, string subject)
        {
            Directory.CreateDirectory(ArchiveFolder);
            File.AppendAllText(PendingFile, string.Join(";", emailId, partner.IsSupplier ? "L" : "K", partner.No, subject.Replace(";", ",")) + Environment.NewLine, new UTF8Encoding(false));
        }

        /// <summary>The customer/supplier a mail was marked for before sending; the mark is removed when its files are filed.</summary>
        private Partner TakePending(string emailId, bool remove)
        {
            if (emailId.Length == 0 || !File.Exists(PendingFile)) return null;
            List<string> lines = File.ReadAllLines(PendingFile).ToList();
            int index = lines.FindIndex(l => l.Split(';')[0] == emailId);
            if (index < 0) return null;
            string[] cells = lines[index].Split(';');
            if (remove)
            {
                lines.RemoveAt(index);
                File.WriteAllLines(PendingFile, lines, new UTF8Encoding(false));
            }
            return cells.Length > 2 ? _data.FindPartner(cells[1] == "L", cells[2]) : null;
        }

        private static long? ToLong(string text) => long.TryParse(text?.Trim(), out long value) ? value : (long?)null;
    }
}
