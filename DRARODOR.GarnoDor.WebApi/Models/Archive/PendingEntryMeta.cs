using System;
using DRARODOR.Common.Mappings;
using DRARODOR.GarnoDor.WebApi.Models.Master;

namespace DRARODOR.GarnoDor.WebApi.Models.Archive
{
    /// <summary>
    /// Additional meta for archive documents.
    /// </summary>
    public class PendingEntryMeta : ModelProxyBase
    {
        /// <summary>
        /// Gets or sets the scan type 1.
        /// </summary>
        /// <value>
        /// The scan type 1.
        /// </value>
        public string ScanType1 { get => this.GetProperty<string>(nameof(ScanType1)); set => this.SetProperty(nameof(ScanType1), value); }

        /// <summary>
        /// Gets or sets the scan type 2.
        /// </summary>
        /// <value>
        /// The scan type 2.
        /// </value>
        public string ScanType2 { get => this.GetProperty<string>(nameof(ScanType2)); set => this.SetProperty(nameof(ScanType2), value); }

        /// <summary>
        /// Gets or sets the entry date.
        /// </summary>
        /// <value>
        /// The entry date.
        /// </value>
        public DateTime EntryDate { get => this.GetProperty<DateTime>(nameof(EntryDate)); set => this.SetProperty(nameof(EntryDate), value); }

        /// <summary>
        /// Gets or sets the doc date.
        /// </summary>
        /// <value>
        /// The doc date.
        /// </value>
        public DateTime? DocDate { get => this.GetProperty<DateTime?>(nameof(DocDate)); set => this.SetProperty(nameof(DocDate), value); }

        /// <summary>
        /// Gets or sets the priority.
        /// </summary>
        /// <value>
        /// The priority.
        /// </value>
        public int Priority { get => this.GetProperty<int>(nameof(Priority)); set => this.SetProperty(nameof(Priority), value); }

        /// <summary>
        /// Gets or sets the order serial no.
        /// </summary>
        /// <value>
        /// The order serial no.
        /// </value>
        public int? OrderSerialNo { get => this.GetProperty<int?>(nameof(OrderSerialNo)); set => this.SetProperty(nameof(OrderSerialNo), value); }

        /// <summary>
        /// Gets or sets the commission no.
        /// </summary>
        /// <value>
        /// The commission no.
        /// </value>
        public string CommissionNo { get => this.GetProperty<string>(nameof(CommissionNo)); set => this.SetProperty(nameof(CommissionNo), value); }

        /// <summary>
        /// Gets or sets the customer invoice no.
        /// </summary>
        /// <value>
        /// The customer invoice no.
        /// </value>
        public string CustomerInvoiceNo { get => this.GetProperty<string>(nameof(CustomerInvoiceNo)); set => this.SetProperty(nameof(CustomerInvoiceNo), value); }

        /// <summary>
        /// Gets or sets the job description.
        /// </summary>
        /// <value>
        /// The job description.
        /// </value>
        public string JobDescription { get => this.GetProperty<string>(nameof(JobDescription)); set => this.SetProperty(nameof(JobDescription), value); }

        /// <summary>
        /// Gets or sets the disposition serial no.
        /// </summary>
        /// <value>
        /// The disposition serial no.
        /// </value>
        public int DispositionSerialNo { get => this.GetProperty<int>(nameof(DispositionSerialNo)); set => this.SetProperty(nameof(DispositionSerialNo), value); }

        /// <summary>
        /// Gets or sets the disposition no.
        /// </summary>
        /// <value>
        /// The disposition no.
        /// </value>
        public string DispositionNo { get => this.GetProperty<string>(nameof(DispositionNo)); set => this.SetProperty(nameof(DispositionNo), value); }

        /// <summary>
        /// Gets or sets the type of the person.
        /// </summary>
        /// <value>
        /// The type of the person.
        /// </value>
        public PersonType? PersonType { get => this.GetProperty<PersonType?>(nameof(PersonType)); set => this.SetProperty(nameof(PersonType), value); }

        /// <summary>
        /// Gets or sets the person code.
        /// </summary>
        /// <value>
        /// The person code.
        /// </value>
        public int? PersonCode { get => this.GetProperty<int?>(nameof(PersonCode)); set => this.SetProperty(nameof(PersonCode), value); }

        /// <summary>
        /// Gets or sets the name of the person.
        /// </summary>
        /// <value>
        /// The name of the person.
        /// </value>
        public string PersonName { get => this.GetProperty<string>(nameof(PersonName)); set => this.SetProperty(nameof(PersonName), value); }

        /// <summary>
        /// Gets or sets the subject.
        /// </summary>
        /// <value>
        /// The subject.
        /// </value>
        public string Subject { get => this.GetProperty<string>(nameof(Subject)); set => this.SetProperty(nameof(Subject), value); }

        /// <summary>
        /// Gets or sets the sender.
        /// </summary>
        /// <value>
        /// The sender.
        /// </value>
        public string Sender { get => this.GetProperty<string>(nameof(Sender)); set => this.SetProperty(nameof(Sender), value); }

        /// <summary>
        /// Gets or sets the recipients.
        /// </summary>
        /// <value>
        /// The recipients.
        /// </value>
        public string Recipients { get => this.GetProperty<string>(nameof(Recipients)); set => this.SetProperty(nameof(Recipients), value); }

        /// <summary>
        /// Gets or sets the archive user code.
        /// </summary>
        /// <value>
        /// The archive user code.
        /// </value>
        public string ArchiveUserCode { get => this.GetProperty<string>(nameof(ArchiveUserCode)); set => this.SetProperty(nameof(ArchiveUserCode), value); }

        /// <summary>
        /// Gets or sets the representative code.
        /// </summary>
        /// <value>
        /// The representative code.
        /// </value>
        public string RepresentativeCode { get => this.GetProperty<string>(nameof(RepresentativeCode)); set => this.SetProperty(nameof(RepresentativeCode), value); }
    }
}
