using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;

namespace DRARODOR.Common.Mappings
{
    /// <summary>
    /// How a search term is matched. Contains is the server default and is never sent.
    /// </summary>
    public enum SearchType
    {
        [EnumMember(Value = "c")] Contains = 0,
        [EnumMember(Value = "s")] StartsWith,
        [EnumMember(Value = "e")] EndsWith,
        [EnumMember(Value = "x")] Exact,
    }

    /// <summary>
    /// How a mail address is looked up. Address (0) is the server default and is not sent.
    /// </summary>
    public enum MailSearchMode
    {
        [EnumMember(Value = "a")] Address = 0,
        [EnumMember(Value = "d")] Domain,
    }

    public interface ISearchInfo
    {
        string? SearchTerm { get; }
        SearchType SearchType { get; }
    }

    public interface IFieldSearchInfo : ISearchInfo
    {
        string? Field { get; }
    }

    /// <summary>
    /// One page of search results as the server sends it.
    /// </summary>
    public class SearchResult<T>
    {
        public List<T> Items { get; set; } = new();

        /// <summary>
        /// Number of hits on the server, which may be more than Items holds.
        /// </summary>
        public int TotalCount { get; set; }

        public static SearchResult<T> Empty() => new();
    }

    public interface IUploadFileDef
    {
        string Name { get; }
        Stream OpenRead();
    }

    public class PhysicalUploadFileDef : IUploadFileDef
    {
        public PhysicalUploadFileDef(string path)
        {
            Path = path;
        }

        public string Path { get; }

        public string Name => System.IO.Path.GetFileName(Path);

        public Stream OpenRead() => File.OpenRead(Path);
    }
}
