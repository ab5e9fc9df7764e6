// Stand-in for the DRARODOR ERP's master data, as far as the add-ins' calls need it: customers and suppliers
// with addresses, e-mail addresses, domains, contact persons and salutations, orders with positions, articles,
// letters with their text blocks, the ERP settings (language, server path, user) and resource strings.
// Read from the hand-editable file StandInData/Stammdaten.xml (and Ressourcen.csv) on every call.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace DRARODOR.StandIn
{
    internal sealed class Contact
    {
        public string Name = "", Salutation = "", Email = "", Function = "";
    }

    /// <summary>A customer (Kunde) or a supplier (Lieferant) with its addresses and contact persons.</summary>
    internal sealed class Partner
    {
        public bool IsSupplier;
        public string No = "", Name1 = "", Name2 = "", Street = "", PostBox = "", PostCode = "", City = "";
        public string Phone = "", Fax = "", Web = "", Salutation = "";
        public bool FollowUp;
        public List<string> Emails = new List<string>();
        public List<string> Domains = new List<string>();
        public List<Contact> Contacts = new List<Contact>();

        public string Kind => IsSupplier ? "Lieferant" : "Kunde";
        public string Display => $"{Kind} {No} {Name1}";

        /// <summary>Every address of the partner: its own and those of its contact persons.</summary>
        public IEnumerable<string> AllEmails => Emails.Concat(Contacts.Select(c => c.Email)).Where(e => e.Length > 0);

        /// <summary>Domains from the explicit list and from all addresses.</summary>
        public IEnumerable<string> AllDomains =>
            Domains.Concat(AllEmails.Select(ErpData.DomainOf)).Where(d => d.Length > 0).Distinct(StringComparer.OrdinalIgnoreCase);

        public string FolderName => ErpData.SafeFileName(Name1);
    }

    internal sealed class OrderPosition
    {
        public string Article = "", Name = "";
        public double Quantity, Delivered;
    }

    internal sealed class Order
    {
        public string No = "", Type = "", Customer = "", Status = "", StatusText = "", DeliveryDate = "", CustomerOrderNo = "", CustomerOrderDate = "";
        public long Year, SerialNo;
        public List<OrderPosition> Positions = new List<OrderPosition>();
    }

    internal sealed class TextBlock
    {
        public string Position = "", Name = "", File = "";
    }

    internal sealed class Letter
    {
        public string No = "", Type = "", Name = "", Customer = "";
        public List<TextBlock> Blocks = new List<TextBlock>();
    }

    internal sealed class ErpData
    {
        public string LanguageId = "de", ServerPath = "", UserId = "", UserName = "", UserEmail = "", UserPhone = "";
        public List<Partner> Partners = new List<Partner>();
        public List<Order> Orders = new List<Order>();
        public Dictionary<string, string> Articles = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public List<Letter> Letters = new List<Letter>();
        /// <summary>The DRARODOR users (Benutzer: Kuerzel, Name, Email); the code is kept in Contact.Function.</summary>
        public List<Contact> Users = new List<Contact>();

        public IEnumerable<Partner> Customers => Partners.Where(p => !p.IsSupplier);
        public IEnumerable<Partner> Suppliers => Partners.Where(p => p.IsSupplier);

        public static ErpData Load(StandInEnvironment env)
        {
            string file = Path.Combine(env.DataFolder, "Stammdaten.xml");
            var data = new ErpData();
            if (!File.Exists(file)) return data;
            XElement root = XDocument.Load(file).Root;
            XElement settings = root.Element("Einstellungen");
            if (settings != null)
            {
                data.LanguageId = A(settings, "Sprache", "de");
                data.ServerPath = A(settings, "ServerPfad");
                data.UserId = A(settings, "BenutzerId");
                data.UserName = A(settings, "BenutzerName");
                data.UserEmail = A(settings, "BenutzerEmail");
                data.UserPhone = A(settings, "BenutzerTelefon");
            }
            foreach (XElement p in root.Elements().Where(e => e.Name == "Kunde" || e.Name == "Lieferant"))
            {
                var partner = new Partner
                {
                    IsSupplier = p.Name == "Lieferant",
                    No = A(p, "Nr"), Name1 = A(p, "Name1"), Name2 = A(p, "Name2"), Street = A(p, "Strasse"),
                    PostBox = A(p, "Postfach"), PostCode = A(p, "PLZ"), City = A(p, "Ort"), Phone = A(p, "Telefon"),
                    Fax = A(p, "Fax"), Web = A(p, "Web"), Salutation = A(p, "Anrede", "Sehr geehrte Damen und Herren"),
                    FollowUp = A(p, "Wiedervorlage") == "1"
                };
                partner.Emails.AddRange(p.Elements("Email").Select(e => e.Value.Trim()));
                partner.Domains.AddRange(p.Elements("Domain").Select(e => e.Value.Trim()));
                foreach (XElement c in p.Elements("Kontakt"))
                    partner.Contacts.Add(new Contact { Name = A(c, "Name"), Salutation = A(c, "Anrede"), Email = A(c, "Email"), Function = A(c, "Funktion") });
                data.Partners.Add(partner);
            }
            foreach (XElement u in root.Elements("Benutzer"))
                data.Users.Add(new Contact { Function = A(u, "Kuerzel"), Name = A(u, "Name"), Email = A(u, "Email") });
            foreach (XElement a in root.Elements("Artikel"))
                data.Articles[A(a, "Nr")] = A(a, "Bezeichnung");
            foreach (XElement o in root.Elements("Auftrag"))
            {
                var order = new Order
                {
                    No = A(o, "Nr"), Type = A(o, "Art", "Auftrag"), Customer = A(o, "Kunde"), Status = A(o, "Status"),
                    StatusText = A(o, "StatusText"), DeliveryDate = A(o, "Liefertermin"), CustomerOrderNo = A(o, "BestellNr"),
                    CustomerOrderDate = A(o, "BestellDatum")
                };
                long.TryParse(A(o, "Jahr"), out order.Year);
                long.TryParse(A(o, "LfdNr"), out order.SerialNo);
                foreach (XElement pos in o.Elements("Position"))
                {
                    var position = new OrderPosition { Article = A(pos, "Artikel") };
                    position.Name = data.Articles.TryGetValue(position.Article, out string name) ? name : "";
                    double.TryParse(A(pos, "Menge", "0"), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out position.Quantity);
                    double.TryParse(A(pos, "Geliefert", "0"), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out position.Delivered);
                    order.Positions.Add(position);
                }
                data.Orders.Add(order);
            }
            foreach (XElement l in root.Elements("Brief"))
            {
                var letter = new Letter { No = A(l, "Nr"), Type = A(l, "Art"), Name = A(l, "Name"), Customer = A(l, "Kunde") };
                foreach (XElement t in l.Elements("Textbaustein"))
                    letter.Blocks.Add(new TextBlock { Position = A(t, "Position"), Name = A(t, "Name"), File = A(t, "Datei") });
                data.Letters.Add(letter);
            }
            return data;
        }

        private static string A(XElement e, string name, string fallback = "") => (string)e.Attribute(name) ?? fallback;

        public static string DomainOf(string address)
        {
            int at = address?.IndexOf('@') ?? -1;
            return at < 0 ? "" : address.Substring(at + 1).Trim().ToLowerInvariant();
        }

        /// <summary>Addresses of an /emailList value: "S:a;R:b" or "a;b"; the S:/R: marks are dropped.</summary>
        public static List<string> ParseEmailList(string list)
        {
            var result = new List<string>();
            if (string.IsNullOrWhiteSpace(list)) return result;
            foreach (string part in list.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string address = part.Trim();
                if (address.Length > 2 && address[1] == ':' && (address[0] == 'S' || address[0] == 'R' || address[0] == 's' || address[0] == 'r'))
                    address = address.Substring(2).Trim();
                if (address.Contains("<") && address.Contains(">"))
                    address = address.Substring(address.IndexOf('<') + 1).TrimEnd('>', ' ');
                if (address.Length > 0 && !result.Contains(address, StringComparer.OrdinalIgnoreCase)) result.Add(address);
            }
            return result;
        }

        /// <summary>
        /// The partners the addresses lead to, in the order of the addresses: first exact matches of the
        /// partners' and contact persons' addresses, then, unless exactOnly (/no_domain_search), the domain.
        /// </summary>
        public List<Partner> FindPartners(IEnumerable<string> addresses, bool exactOnly, Func<Partner, bool> filter = null)
        {
            var found = new List<Partner>();
            var list = addresses.ToList();
            IEnumerable<Partner> candidates = filter == null ? Partners : Partners.Where(filter);
            foreach (string address in list)
                foreach (Partner p in candidates)
                    if (!found.Contains(p) && p.AllEmails.Any(e => e.Equals(address, StringComparison.OrdinalIgnoreCase)))
                        found.Add(p);
            if (!exactOnly)
                foreach (string address in list)
                {
                    string domain = DomainOf(address);
                    if (domain.Length == 0) continue;
                    foreach (Partner p in candidates)
                        if (!found.Contains(p) && p.AllDomains.Contains(domain, StringComparer.OrdinalIgnoreCase))
                            found.Add(p);
                }
            return found;
        }

        public Partner FindPartner(bool supplier, string no) =>
            Partners.FirstOrDefault(p => p.IsSupplier == supplier && p.No.Equals(no?.Trim() ?? "", StringComparison.OrdinalIgnoreCase));

        /// <summary>The order whose number (or serial number as a whole word) appears in the text.</summary>
        public Order FindOrderInText(string text)
        {
            if (string.IsNullOrEmpty(text)) return null;
            Order byNo = Orders.FirstOrDefault(o => o.No.Length > 0 && text.IndexOf(o.No, StringComparison.OrdinalIgnoreCase) >= 0);
            if (byNo != null) return byNo;
            return Orders.FirstOrDefault(o => o.SerialNo > 0 &&
                System.Text.RegularExpressions.Regex.IsMatch(text, @"(?<!\d)" + o.SerialNo + @"(?!\d)"));
        }

        /// <summary>Resource strings (Id;de;en …) from StandInData/Ressourcen.csv in the given language.</summary>
        public static List<KeyValuePair<int, string>> LoadResources(StandInEnvironment env, string language)
        {
            var result = new List<KeyValuePair<int, string>>();
            string file = Path.Combine(env.DataFolder, "Ressourcen.csv");
            if (!File.Exists(file)) return result;
            string[] lines = File.ReadAllLines(file);
            if (lines.Length == 0) return result;
            string[] header = lines[0].Split(';');
            int column = Array.FindIndex(header, h => h.Trim().Equals(language, StringComparison.OrdinalIgnoreCase));
            if (column < 1) column = 1;
            foreach (string line in lines.Skip(1))
            {
                string[] cells = line.Split(';');
                if (cells.Length < 2 || !int.TryParse(cells[0].Trim(), out int id)) continue;
                string text = column < cells.Length && cells[column].Trim().Length > 0 ? cells[column] : cells[1];
                result.Add(new KeyValuePair<int, string>(id, text.Trim()));
            }
            return result;
        }

        public static string SafeFileName(string name)
        {
            foreach (char c in Path.GetInvalidFileNameChars().Concat(new[] { '\\', '/', ':', '*', '?', '"', '<', '>', '|' }))
                name = name.Replace(c, '_');
            name = name.Trim().TrimEnd('.');
            return name.Length > 80 ? name.Substring(0, 80) : name;
        }
    }
}
