// Stand-in helper: reads one named part of a multipart/form-data body for the project-management stand-in.
using System;
using System.Text;
using System.Text.RegularExpressions;

namespace WelleRexServers
{
    /// <summary>
    /// Takes the boundary from the content type and walks the body delimiter by delimiter. The
    /// first part with a matching name yields its file name and the bytes from after its blank
    /// header line up to the CRLF before the next delimiter.
    /// </summary>
    internal static class MultipartReader
    {
        /// <summary>Returns file name and bytes of the part named partName, or null.</summary>
        public static (string fileName, byte[] data)? ReadPart(string contentType, byte[] body, string partName)
        {
            var bm = Regex.Match(contentType ?? "", "boundary=\"?([^\";]+)\"?");
            if (!bm.Success) return null;
            var delimiter = Encoding.ASCII.GetBytes("--" + bm.Groups[1].Value);
            var pos = IndexOf(body, delimiter, 0);
            while (pos >= 0)
            {
                var headStart = pos + delimiter.Length + 2; // CRLF after the boundary
                var headEnd = IndexOf(body, Encoding.ASCII.GetBytes("\r\n\r\n"), headStart);
                if (headEnd < 0) return null;
                var next = IndexOf(body, delimiter, headEnd);
                if (next < 0) return null;
                var headers = Encoding.UTF8.GetString(body, headStart, headEnd - headStart);
                var name = Regex.Match(headers, "[;\\s]name=\"?([^\";\\r\\n]+)\"?");
                if (name.Success && name.Groups[1].Value == partName)
                {
                    var dataStart = headEnd + 4;
                    var data = new byte[next - 2 - dataStart]; // CRLF before the next boundary
                    Array.Copy(body, dataStart, data, 0, data.Length);
                    return (FileName(headers), data);
                }
                pos = next;
            }
            return null;
        }

        /// <summary>filename*=utf-8''… wins over filename="…"; an RFC 2047 base64 name is decoded.</summary>
        private static string FileName(string headers)
        {
            var ext = Regex.Match(headers, "filename\\*=utf-8''([^;\\r\\n]+)", RegexOptions.IgnoreCase);
            if (ext.Success) return Uri.UnescapeDataString(ext.Groups[1].Value);
            var file = Regex.Match(headers, "filename=\"?([^\";\\r\\n]*)\"?");
            if (!file.Success) return "";
            var b64 = Regex.Match(file.Groups[1].Value, "^=\\?utf-8\\?B\\?(.*)\\?=$", RegexOptions.IgnoreCase);
            return b64.Success ? Encoding.UTF8.GetString(Convert.FromBase64String(b64.Groups[1].Value)) : file.Groups[1].Value;
        }

        private static int IndexOf(byte[] haystack, byte[] needle, int start)
        {
            for (var i = start; i <= haystack.Length - needle.Length; i++)
            {
                var j = 0;
                while (j < needle.Length && haystack[i + j] == needle[j]) j++;
                if (j == needle.Length) return i;
            }
            return -1;
        }
    }
}
