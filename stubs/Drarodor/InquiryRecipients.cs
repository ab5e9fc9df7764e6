// Stand-in for DRARODORAnfrageEmail.exe /selectRecipients: the ERP's choice of suppliers and contact persons for
// an inquiry. Writes Temp/DRARODORAnfrageEmailRecipients.xml (inquiry_recipients/recipient/supplier +
// contact_person, attributes) that the Outlook add-ins read before sending the inquiry.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace DRARODOR.StandIn
{
    internal sealed class InquiryRecipients
    {
        private readonly StandInEnvironment _env;

        public InquiryRecipients(StandInEnvironment env)
        {
            _env = env;
        }

        public int Run()
        {
            if (!_env.Has("selectRecipients"))
            {
                _env.Log("unbekannter Aufruf");
                return 1;
            }
            ErpData data = ErpData.Load(_env);
            // One entry per contact person; a supplier without contact persons is offered with its own address.
            var entries = new List<ChoiceEntry<(Partner Supplier, Contact Contact)>>();
            foreach (Partner s in data.Suppliers)
            {
                if (s.Contacts.Count == 0)
                    entries.Add(new ChoiceEntry<(Partner, Contact)>((s, null), $"{s.Name1} <{s.Emails.FirstOrDefault()}>", s.No, s.Name1));
                foreach (Contact c in s.Contacts)
                    entries.Add(new ChoiceEntry<(Partner, Contact)>((s, c), $"{s.Name1} - {c.Name} <{c.Email}>", c.Name, c.Email, s.No, s.Name1));
            }
            var chosen = StandInUi.Choose(_env, "Lieferanten für die Anfrage auswählen", entries, true);
            if (chosen == null)
            {
                _env.Log("Anfrage-Empfänger: Auswahl abgebrochen, keine Datei");
                return 0;
            }
            var recipients = chosen.Select(e =>
            {
                Partner s = e.Value.Supplier;
                Contact c = e.Value.Contact;
                var recipient = new XElement("recipient",
                    new XElement("supplier", new XAttribute("name", s.Name1), new XAttribute("salutation", s.Salutation),
                        new XAttribute("email", s.Emails.FirstOrDefault() ?? "")));
                if (c != null)
                    recipient.Add(new XElement("contact_person", new XAttribute("description", c.Function), new XAttribute("salutation", c.Salutation),
                        new XAttribute("name", c.Name), new XAttribute("email", c.Email)));
                return recipient;
            }).ToList();
            string file = Path.Combine(_env.TempFolder, "DRARODORAnfrageEmailRecipients.xml");
            Messenger.WriteXml(file, new XElement("inquiry_recipients", recipients));
            _env.Log($"{file}: {string.Join(", ", chosen.Select(e => e.Display))}");
            return 0;
        }
    }
}
