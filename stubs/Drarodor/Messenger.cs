// Stand-in for DRARODORMessageVonEmail.exe, the DRARODOR messenger the add-ins call: the installation and rights
// check (/checkDRARODORInstallation), the ERP views opened from e-mail addresses (/info, /archiv, /order, /offer,
// /calendar_offer, /inquiry, /letter, /phonecall, /open_folder_customer|supplier, /open_folder_order,
// /open_schedule, /open_order, /open_print), salutations, text blocks, address selection and resource strings.
// Every answer is computed from StandInData/ and the arguments; each call is appended to StandInData/log.txt.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace DRARODOR.StandIn
{
    internal sealed class Messenger
    {
        private readonly StandInEnvironment _env;
        private readonly ErpData _data;

        public Messenger(StandInEnvironment env)
        {
            _env = env;
            _data = ErpData.Load(env);
        }

        public int Run()
        {
            string command = _env.Command.ToLowerInvariant();
            switch (command)
            {
                case "checkdrarodorinstallation": return CheckInstallation();
                case "info":
                case "archiv":
                case "order":
                case "offer":
                case "calendar_offer":
                case "inquiry":
                case "letter":
                case "phonecall":
                case "open_folder_customer":
                case "open_folder_supplier": return PartnerView(command);
                case "open_folder_order":
                case "open_schedule":
                case "open_order":
                case "open_print": return OrderView(command);
                case "ask_salutations": return AskSalutations();
                case "select_text_block": return SelectTextBlock();
                case "import_text_blocks": return ImportTextBlocks();
                case "select_customer_address": return SelectAddress(false);
                case "select_supplier_address": return SelectAddress(true);
                case "get_all_resource_strings": return GetAllResourceStrings();
                case "get_users": return GetUsers();
                default:
                    _env.Log("unbekannter Aufruf");
                    return 1;
            }
        }

        #region Installation and rights

        private static readonly string[] ProgramNames =
        {
            "DRARODORMessageVonEmail", "DRARODORAnfrageEmail", "DRARODOROutlookArchivierung",
            "DRARODOROutlookNachArchivierung", "DRARODORMailJob", "DRARODOREmailReminderAnzeige"
        };

        /// <summary>Complete when all six programs, the folders Temp, data, Resources, sys_dats and the master data are there.</summary>
        private bool InstallationComplete()
        {
            return ProgramNames.All(n => File.Exists(Path.Combine(_env.BaseFolder, n + ".exe")))
                   && new[] { "Temp", "data", "Resources", "sys_dats" }.All(d => Directory.Exists(Path.Combine(_env.BaseFolder, d)))
                   && File.Exists(Path.Combine(_env.DataFolder, "Stammdaten.xml"));
        }

        /// <summary>The rights of StandInData/rights.txt (Key=Value lines); without that file nothing is granted.</summary>
        private Dictionary<string, string> ReadRights()
        {
            var rights = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            string file = Path.Combine(_env.DataFolder, "rights.txt");
            if (!File.Exists(file)) return rights;
            foreach (string line in File.ReadAllLines(file))
            {
                int eq = line.IndexOf('=');
                if (eq <= 0 || line.TrimStart().StartsWith("#")) continue;
                rights[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Trim();
            }
            return rights;
        }

        private int CheckInstallation()
        {
            bool complete = InstallationComplete();
            Dictionary<string, string> rights = ReadRights();
            // An incomplete installation grants nothing, whatever the rights file says.
            Func<string, string> right = key => complete && rights.TryGetValue(key, out string v) && v == "1" ? "1" : "0";
            string edition = complete && rights.TryGetValue("Edition", out string e) && int.TryParse(e, out int ed) ? ed.ToString() : "0";
            var globals = new List<string>();
            if (complete && rights.TryGetValue("ActiveGlobals", out string g))
                globals.AddRange(g.Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries).Where(x => int.TryParse(x, out _)));
            string serverPath = ServerPath();

            string resultPath = StandInEnvironment.NativePath(_env.Value("result_file_path"));
            string written;
            if (string.IsNullOrEmpty(resultPath) && _env.Has("outlook_layout"))
            {
                // The older Outlook add-in asks without a result path and reads "key = value" lines from Temp.
                resultPath = Path.Combine(_env.TempFolder, "DRARODOROutlookPlugInDRARODORCheck.txt");
                var text = new StringBuilder();
                text.Append("DRARODORInst = ").Append(complete ? "1" : "0").Append("\r\n");
                text.Append("AddIn = ").Append(right("AddInAllowed")).Append("\r\n");
                text.Append("Inquiry = ").Append(right("InquiryAllowed")).Append("\r\n");
                text.Append("Newsletter = ").Append(right("NewsletterAllowed")).Append("\r\n");
                text.Append("Archive = ").Append(right("ArchiveAllowed")).Append("\r\n");
                text.Append("Language = ").Append(_data.LanguageId).Append("\r\n");
                text.Append("ServerPath = ").Append(serverPath).Append("\r\n");
                Directory.CreateDirectory(Path.GetDirectoryName(resultPath));
                File.WriteAllText(resultPath, text.ToString(), new UTF8Encoding(false));
                written = "Textdatei";
            }
            else
            {
                if (string.IsNullOrEmpty(resultPath))
                    resultPath = Path.Combine(_env.TempFolder, "DRARODOROutlookPlugInDRARODORCheck.xml");
                var doc = new XElement("CheckDrarodorResults",
                    new XElement("InstallationComplete", complete ? "1" : "0"),
                    new XElement("AddInAllowed", right("AddInAllowed")),
                    new XElement("InquiryAllowed", right("InquiryAllowed")),
                    new XElement("NewsletterAllowed", right("NewsletterAllowed")),
                    new XElement("ArchiveAllowed", right("ArchiveAllowed")),
                    new XElement("LanguageId", _data.LanguageId),
                    new XElement("ServerPath", serverPath),
                    new XElement("DrarodorUserId", _data.UserId),
                    new XElement("DrarodorUserName", _data.UserName),
                    new XElement("DrarodorEdition", edition),
                    new XElement("ActiveGlobals", globals.Select(x => new XElement("ActiveGlobal", x))));
                WriteXml(resultPath, doc);
                written = "XML";
            }
            _env.Log($"{written} {resultPath}: Installation {(complete ? "vollständig" : "unvollständig")}, AddIn {right("AddInAllowed")}, " +
                     $"Anfrage {right("InquiryAllowed")}, Newsletter {right("NewsletterAllowed")}, Archiv {right("ArchiveAllowed")}, Edition {edition}");
            return 0;
        }

        /// <summary>The server folder of the settings (relative paths inside StandInData), created when missing.</summary>
        private string ServerPath()
        {
            if (string.IsNullOrWhiteSpace(_data.ServerPath)) return "";
            string path = Path.GetFullPath(_env.DataPath(_data.ServerPath));
            Directory.CreateDirectory(path);
            return path;
        }

        #endregion

        #region ERP views from e-mail addresses

        private int PartnerView(string command)
        {
            List<string> addresses = ErpData.ParseEmailList(_env.Value("emailList"));
            bool exactOnly = _env.Has("no_domain_search");
            Func<Partner, bool> filter = null;
            // Order, offer, calendar offer and inquiry are processes of a customer (the add-in's process choice).
            if (command == "order" || command == "offer" || command == "calendar_offer" || command == "inquiry" || command == "open_folder_customer")
                filter = p => !p.IsSupplier;
            else if (command == "open_folder_supplier")
                filter = p => p.IsSupplier;

            string title = ViewTitle(command);
            List<Partner> found = _data.FindPartners(addresses, exactOnly, filter);
            if (found.Count == 0)
            {
                string none = $"Zu {string.Join(", ", addresses)} wurde {(exactOnly ? "(nur genaue Adresse) " : "")}keine Adresse gefunden.";
                _env.Log(title + ": " + none);
                StandInUi.ShowView(_env, title, none);
                return 0;
            }
            var entries = found.Select(p => new ChoiceEntry<Partner>(p, p.Display, p.No, p.Name1)).ToList();
            ChoiceEntry<Partner> chosen = StandInUi.ChooseOne(_env, "Adresse auswählen", entries, false);
            if (chosen == null)
            {
                _env.Log(title + ": keine Adresse ausgewählt");
                return 0;
            }
            Partner partner = chosen.Value;
            Contact contact = partner.Contacts.FirstOrDefault(c => addresses.Contains(c.Email, StringComparer.OrdinalIgnoreCase));

            var text = new StringBuilder();
            text.AppendLine($"{partner.Kind} {partner.No}");
            AppendAddress(text, partner);
            text.AppendLine();
            string result;
            switch (command)
            {
                case "info":
                    text.AppendLine("Ansprechpartner:");
                    foreach (Contact c in partner.Contacts)
                        text.AppendLine($"  {c.Name} ({c.Function}) {c.Email}");
                    var orders = _data.Orders.Where(o => !partner.IsSupplier && o.Customer == partner.No).ToList();
                    text.AppendLine("Vorgänge: " + (orders.Count == 0 ? "keine" : string.Join(", ", orders.Select(o => $"{o.Type} {o.No} ({o.StatusText})"))));
                    result = "Info";
                    break;
                case "archiv":
                    List<string> archived = ArchiveEntries(partner);
                    text.AppendLine($"Archiv ({archived.Count} E-Mails):");
                    foreach (string entry in archived) text.AppendLine("  " + entry);
                    result = $"Archiv mit {archived.Count} E-Mails";
                    break;
                case "order":
                case "offer":
                case "calendar_offer":
                case "inquiry":
                    result = "neu: " + title;
                    AppendOrderFiles(text, ref result);
                    break;
                case "letter":
                case "phonecall":
                    Contact to = contact ?? partner.Contacts.FirstOrDefault();
                    text.AppendLine((command == "letter" ? "Neuer Brief an " : "Neue Telefonnotiz zu ") + (to?.Name ?? partner.Name1));
                    text.AppendLine("Anrede: " + (to?.Salutation.Length > 0 ? to.Salutation : partner.Salutation));
                    if (command == "phonecall") text.AppendLine("Telefon: " + partner.Phone);
                    result = (command == "letter" ? "Brief an " : "Telefonnotiz zu ") + (to?.Name ?? partner.Name1);
                    break;
                default:
                    string folder = PartnerFolder(partner);
                    Directory.CreateDirectory(folder);
                    text.AppendLine("Ordner: " + folder);
                    foreach (string f in Directory.GetFileSystemEntries(folder).OrderBy(x => x))
                        text.AppendLine("  " + Path.GetFileName(f));
                    result = "Ordner " + folder;
                    break;
            }
            if (contact != null) text.AppendLine().AppendLine("Ansprechpartner aus der E-Mail: " + contact.Name);
            _env.Log($"{title}: {partner.Display}: {result}");
            StandInUi.ShowView(_env, $"{title} - {partner.Name1}", text.ToString());
            return 0;
        }

        private static string ViewTitle(string command)
        {
            switch (command)
            {
                case "info": return "Info";
                case "archiv": return "Archiv";
                case "order": return "Auftrag";
                case "offer": return "Angebot";
                case "calendar_offer": return "Terminangebot";
                case "inquiry": return "Anfrage";
                case "letter": return "Brief";
                case "phonecall": return "Telefonnotiz";
                case "open_folder_customer": return "Kundenordner";
                case "open_folder_supplier": return "Lieferantenordner";
                case "open_folder_order": return "Auftragsordner";
                case "open_schedule": return "Termine";
                case "open_order": return "Vorgang";
                default: return "Druck";
            }
        }

        private static void AppendAddress(StringBuilder text, Partner p)
        {
            text.AppendLine(p.Name1);
            if (p.Name2.Length > 0) text.AppendLine(p.Name2);
            if (p.PostBox.Length > 0) text.AppendLine("Postfach " + p.PostBox);
            text.AppendLine(p.Street);
            text.AppendLine((p.PostCode + " " + p.City).Trim());
        }

        private string PartnerFolder(Partner p) => Path.Combine(_env.DataFolder, "Archiv", p.FolderName);

        private List<string> ArchiveEntries(Partner p)
        {
            string index = Path.Combine(PartnerFolder(p), "Archiv.csv");
            return File.Exists(index) ? File.ReadAllLines(index).Where(l => l.Trim().Length > 0).ToList() : new List<string>();
        }

        /// <summary>Positions (/orderItems) and invoice address (/orderData) the add-in took from the mail.</summary>
        private void AppendOrderFiles(StringBuilder text, ref string result)
        {
            string itemsFile = StandInEnvironment.NativePath(_env.Value("orderItems"));
            if (!string.IsNullOrEmpty(itemsFile) && File.Exists(itemsFile))
            {
                var items = XDocument.Load(itemsFile).Descendants().Where(e => e.Element("ArticleNumber") != null).ToList();
                text.AppendLine("Positionen:");
                foreach (XElement item in items)
                {
                    string article = (string)item.Element("ArticleNumber") ?? "";
                    string quantity = (string)item.Element("Quantity") ?? "0";
                    string name = _data.Articles.TryGetValue(article, out string n) ? n : "(Artikel unbekannt)";
                    text.AppendLine($"  {quantity} x {article} {name}");
                }
                result += $", {items.Count} Positionen";
            }
            string dataFile = StandInEnvironment.NativePath(_env.Value("orderData"));
            if (!string.IsNullOrEmpty(dataFile) && File.Exists(dataFile))
            {
                string invoice = (string)XDocument.Load(dataFile).Descendants("InvoiceAddress").FirstOrDefault() ?? "";
                text.AppendLine("Rechnungsadresse: " + invoice);
                if (invoice.Length > 0) result += ", Rechnungsadresse";
            }
        }

        private int OrderView(string command)
        {
            string title = ViewTitle(command);
            string dataFile = StandInEnvironment.NativePath(_env.Value("email_data"));
            string subject = "";
            if (!string.IsNullOrEmpty(dataFile) && File.Exists(dataFile))
                subject = (string)XDocument.Load(dataFile).Descendants("subject").FirstOrDefault() ?? "";
            Order order = _data.FindOrderInText(subject);
            if (order == null)
            {
                string none = $"Im Betreff \"{subject}\" wurde kein Vorgang gefunden.";
                _env.Log(title + ": " + none);
                StandInUi.ShowView(_env, title, none);
                return 0;
            }
            Partner customer = _data.FindPartner(false, order.Customer);
            var text = new StringBuilder();
            text.AppendLine($"{order.Type} {order.No} - {customer?.Name1 ?? order.Customer}");
            string result;
            switch (command)
            {
                case "open_folder_order":
                    string folder = Path.Combine(_env.DataFolder, "Archiv", customer?.FolderName ?? ErpData.SafeFileName(order.Customer), "Vorgang " + ErpData.SafeFileName(order.No));
                    Directory.CreateDirectory(folder);
                    text.AppendLine("Ordner: " + folder);
                    foreach (string f in Directory.GetFileSystemEntries(folder).OrderBy(x => x)) text.AppendLine("  " + Path.GetFileName(f));
                    result = "Ordner " + folder;
                    break;
                case "open_schedule":
                    text.AppendLine("Liefertermin: " + (order.DeliveryDate.Length > 0 ? order.DeliveryDate : "offen"));
                    result = "Termin " + (order.DeliveryDate.Length > 0 ? order.DeliveryDate : "offen");
                    break;
                case "open_order":
                    text.AppendLine("Status: " + order.StatusText);
                    foreach (OrderPosition p in order.Positions) text.AppendLine($"  {p.Quantity} x {p.Article} {p.Name}");
                    result = $"{order.Positions.Count} Positionen";
                    break;
                default:
                    string printFile = Path.Combine(_env.DataFolder, "Druck", ErpData.SafeFileName(order.No) + ".txt");
                    Directory.CreateDirectory(Path.GetDirectoryName(printFile));
                    var print = new StringBuilder();
                    if (customer != null) AppendAddress(print, customer);
                    print.AppendLine().AppendLine($"{order.Type} {order.No} vom {DateTime.Today:dd.MM.yyyy}").AppendLine();
                    foreach (OrderPosition p in order.Positions) print.AppendLine($"{p.Quantity,6} x {p.Article,-12} {p.Name}");
                    File.WriteAllText(printFile, print.ToString(), new UTF8Encoding(false));
                    text.Append(print);
                    result = "Druck " + printFile;
                    break;
            }
            _env.Log($"{title}: {order.Type} {order.No}: {result}");
            StandInUi.ShowView(_env, $"{title} - {order.No}", text.ToString());
            return 0;
        }

        #endregion

        #region Salutations, text blocks, addresses, resource strings

        /// <summary>Every salutation the addresses lead to: the contact person's first, then the partner's.</summary>
        private int AskSalutations()
        {
            List<string> addresses = ErpData.ParseEmailList(_env.Value("emailList"));
            var salutations = new List<string>();
            foreach (Partner p in _data.FindPartners(addresses, false))
            {
                foreach (Contact c in p.Contacts.Where(c => addresses.Contains(c.Email, StringComparer.OrdinalIgnoreCase)))
                    if (c.Salutation.Length > 0 && !salutations.Contains(c.Salutation)) salutations.Add(c.Salutation);
                if (p.Salutation.Length > 0 && !salutations.Contains(p.Salutation)) salutations.Add(p.Salutation);
            }
            string file = Path.Combine(_env.TempFolder, "DRARODORAddInSalutations.xml");
            if (salutations.Count == 0)
            {
                _env.Log("keine Anrede gefunden, keine Datei");
                return 0;
            }
            WriteXml(file, new XElement("salutations", salutations.Select(s => new XElement("salutation", s))));
            _env.Log($"{file}: {string.Join(" | ", salutations)}");
            return 0;
        }

        private IEnumerable<(Letter Letter, TextBlock Block)> AllBlocks() =>
            _data.Letters.SelectMany(l => l.Blocks.Select(b => (l, b)));

        private int SelectTextBlock()
        {
            var entries = AllBlocks().Select(x => new ChoiceEntry<TextBlock>(x.Block, $"{x.Letter.Name}: {x.Block.Name}", x.Block.Name, Path.GetFileName(x.Block.File))).ToList();
            ChoiceEntry<TextBlock> chosen = StandInUi.ChooseOne(_env, "Textbaustein auswählen", entries, true);
            if (chosen == null)
            {
                _env.Log("Textbaustein: keiner ausgewählt, keine Datei");
                return 0;
            }
            string file = Path.Combine(_env.TempFolder, "DRARODORAddInTextBlocks.xml");
            string blockPath = Path.GetFullPath(_env.DataPath(chosen.Value.File));
            WriteXml(file, new XElement("text_blocks", new XElement("text_block", new XAttribute("file_path", blockPath))));
            _env.Log($"{file}: Textbaustein {chosen.Value.Name} ({blockPath})");
            return 0;
        }

        private int ImportTextBlocks()
        {
            var blocks = new List<XElement>();
            foreach (var (letter, block) in AllBlocks())
            {
                string path = Path.GetFullPath(_env.DataPath(block.File));
                Partner customer = _data.FindPartner(false, letter.Customer);
                blocks.Add(new XElement("text_block",
                    new XElement("letter_no", letter.No),
                    new XElement("letter_text_block_position", block.Position),
                    new XElement("name_of_letter", letter.Type),
                    new XElement("letter_name", letter.Name),
                    new XElement("letter_path", Path.GetDirectoryName(path) + Path.DirectorySeparatorChar),
                    new XElement("letter_name_doc", Path.GetFileName(path)),
                    new XElement("customer_name1", customer?.Name1 ?? letter.Customer)));
            }
            string file = Path.Combine(_env.TempFolder, "DRARODORAddInTextBlocksImport.xml");
            WriteXml(file, new XElement("text_blocks", blocks));
            _env.Log($"{file}: {blocks.Count} Textbausteine");
            return 0;
        }

        private int SelectAddress(bool supplier)
        {
            var entries = (supplier ? _data.Suppliers : _data.Customers)
                .Select(p => new ChoiceEntry<Partner>(p, $"{p.Name1}, {p.City} ({p.No})", p.No, p.Name1)).ToList();
            ChoiceEntry<Partner> chosen = StandInUi.ChooseOne(_env, supplier ? "Lieferant auswählen" : "Kunde auswählen", entries, true);
            if (chosen == null)
            {
                _env.Log("Adresse: keine ausgewählt, keine Datei");
                return 0;
            }
            Partner p = chosen.Value;
            string prefix = supplier ? "supplier" : "customer";
            string file = Path.Combine(_env.TempFolder, supplier ? "DRARODORAddInSupplierAddress.xml" : "DRARODORAddInCustomerAddress.xml");
            WriteXml(file, new XElement(prefix + "_address",
                new XElement(prefix + "_name1", p.Name1),
                new XElement(prefix + "_name2", p.Name2),
                new XElement("post_code2", p.PostBox),
                new XElement("street", p.Street),
                new XElement("city_code1", p.PostCode),
                new XElement("city_code2", p.City),
                new XElement("telephone", p.Phone),
                new XElement("fax", p.Fax),
                new XElement("email", p.Emails.FirstOrDefault() ?? ""),
                new XElement("web", p.Web)));
            _env.Log($"{file}: {p.Display}");
            return 0;
        }

        private int GetAllResourceStrings()
        {
            string file = StandInEnvironment.NativePath(_env.Value("result_file_path"));
            if (string.IsNullOrEmpty(file)) file = Path.Combine(_env.BaseFolder, "data", "DRARODOROtlookAddInAskLngRes_result.xml");
            List<KeyValuePair<int, string>> resources = ErpData.LoadResources(_env, _data.LanguageId);
            WriteXml(file, new XElement("LanguageAskResults",
                new XElement("Resources", resources.Select(r => new XElement("Resource",
                    new XElement("Id", r.Key.ToString(CultureInfo.InvariantCulture)), new XElement("Text", r.Value))))));
            _env.Log($"{file}: {resources.Count} Texte ({_data.LanguageId})");
            return 0;
        }

        /// <summary>The user list WelleRex's ConfigurationHandling.ReadDrarodorUsers reads (drarodor_users/users/user_data).</summary>
        private int GetUsers()
        {
            string file = StandInEnvironment.NativePath(_env.Value("result_file_path"));
            WriteXml(file, new XElement("drarodor_users", new XElement("users", _data.Users.Select(u => new XElement("user_data",
                new XElement("user_code", u.Function), new XElement("user_name", u.Name), new XElement("email", u.Email))))));
            _env.Log($"{file}: {_data.Users.Count} Benutzer");
            return 0;
        }

        #endregion

        /// <summary>
        /// Writes indented UTF-8 XML: the add-ins read some files with ReadElementContentAs… followed by Read(),
        /// which skips a sibling that follows without whitespace between.
        /// </summary>
        internal static void WriteXml(string path, XElement root)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
            var settings = new XmlWriterSettings { Indent = true, IndentChars = "    ", Encoding = new UTF8Encoding(false) };
            using (XmlWriter writer = XmlWriter.Create(path, settings))
                new XDocument(new XDeclaration("1.0", "utf-8", null), root).Save(writer);
        }
    }
}
