/*
 * Parses and formats document types of the form main/sub/scan1 scan2, upper-casing every part.
 */
using System;

namespace DRARODOR.GarnoDor.WebApi
{
    public readonly struct ArchiveDocumentType
    {
        private static readonly char[] separators = new[] { '/' };

        public string MainType { get; }
        public string SubType { get; }
        public string ScanType1 { get; }
        public string ScanType2 { get; }

        public ArchiveDocumentType(string mainType, string subType, string scanType1, string scanType2) : this()
        {
            MainType = mainType;
            SubType = subType;
            ScanType1 = scanType1;
            ScanType2 = scanType2;
        }

        /// <summary>
        /// Fails only on null; even an empty string parses, with missing parts left empty.
        /// Splitting at most twice keeps later slashes in the scan part: "doc/inv/a b/c" gives DOC,
        /// INV, "A" and "B/C".
        /// </summary>
        public static bool TryParse(string? raw, out ArchiveDocumentType res)
        {
            res = default;
            if (raw is not null)
            {
                var parts = raw.Split(separators, 3);

                var mainType = parts[0].ToUpperInvariant();
                var subType = parts.Length > 1 ? parts[1].ToUpperInvariant() : "";

                string scanType1;
                string scanType2;

                if (parts.Length > 2)
                {
                    scanType1 = parts[2].ToUpperInvariant();

                    // Only the first space splits, so "A B C" gives "A" and "B C".
                    int ix = scanType1.IndexOf(' ');
                    if (ix == -1)
                    {
                        scanType2 = "";
                    }
                    else
                    {
                        scanType2 = scanType1.Substring(ix + 1);
                        scanType1 = scanType1.Substring(0, ix);
                    }

                }
                else
                {
                    scanType1 = scanType2 = "";
                }

                res = new ArchiveDocumentType(mainType, subType, scanType1, scanType2);

                return true;
            }

            return false;
        }

        /// <summary>
        /// Always writes both slashes and the space, so a type parsed from "DOC" formats as "DOC//
        /// ".
        /// </summary>
        public override string ToString()
        {
            return MainType + "/" + SubType + "/" + ScanType1 + " " + ScanType2;
        }
    }
}
