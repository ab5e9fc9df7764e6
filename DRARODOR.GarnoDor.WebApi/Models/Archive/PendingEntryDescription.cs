using System;

namespace DRARODOR.GarnoDor.WebApi.Models.Archive
{
    /// <summary>
    /// Description of a <see cref="PendingEntry"/>.
    /// </summary>
    public class PendingEntryDescription : PendingEntryMeta
    {
        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public Guid Id { get; set; }

        /// <summary>
        /// Gets or sets the type of the document.
        /// </summary>
        /// <value>
        /// The type of the document.
        /// </value>
        public string DocType { get; set; }

        /// <summary>
        /// Gets or sets the sub type.
        /// </summary>
        /// <value>
        /// The sub type.
        /// </value>
        public string SubType { get; set; }

        /// <summary>
        /// Gets or sets the status.
        /// </summary>
        /// <value>
        /// The status.
        /// </value>
        public PendingEntryStatus Status { get; set; }

        /// <summary>
        /// Gets or sets the name of the file.
        /// </summary>
        /// <value>
        /// The name of the file.
        /// </value>
        public string FileName { get; set; }

        /// <summary>
        /// Gets or sets the name of the preview.
        /// </summary>
        /// <value>
        /// The name of the preview.
        /// </value>
        public string PreviewName { get; set; }

        /// <summary>
        /// Gets or sets the name of the original.
        /// </summary>
        /// <value>
        /// The name of the original.
        /// </value>
        public string OriginalName { get; set; }

        /// <summary>
        /// Gets or sets the user identifier.
        /// </summary>
        /// <value>
        /// The user identifier.
        /// </value>
        public string UserId { get; set; }

        /// <summary>
        /// Gets or sets the user code.
        /// </summary>
        /// <value>
        /// The user code.
        /// </value>
        public string UserCode { get; set; }

        /// <summary>
        /// Gets the type of the document.
        /// </summary>
        /// <returns></returns>
        public ArchiveDocumentType GetDocumentType()
        {
            // Combines the two type strings of this entry with the two scan types inherited from
            // PendingEntryMeta, in that order.
            return new ArchiveDocumentType(this.DocType, this.SubType, this.ScanType1, this.ScanType2);
        }
    }
}
