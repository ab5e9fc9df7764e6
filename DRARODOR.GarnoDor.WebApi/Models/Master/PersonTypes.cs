using System.Runtime.Serialization;

namespace DRARODOR.GarnoDor.WebApi.Models.Master
{
    /// <summary>
    /// The codes are the type letters of a person reference, e.g. "K-42" for customer 42.
    /// </summary>
    public enum PersonType
    {
        Unknown = 0,
        [EnumMember(Value = "K")] Customer = 1,
        [EnumMember(Value = "L")] Supplier = 2,
    }

    public interface IPersonRef
    {
        PersonType PersonType { get; }
        int PersonCode { get; }
    }

    public interface IContactRef : IPersonRef
    {
        int ContactCode { get; }
    }

    public interface IPersonBase
    {
    }

    public interface IAddressLinesCityPost
    {
        string PostboxCode { get; }
        string Postbox { get; }
    }

    public interface IAddressLinesCity2
    {
        string Line1 { get; }
        string Line2 { get; }
        string Line3 { get; }
        string Line4 { get; }
        string CityCode { get; }
        string City { get; }
    }

    /// <summary>
    /// All (0) is the server default: persons and their contacts.
    /// </summary>
    public enum ContactSearchMode
    {
        [EnumMember(Value = "a")] All = 0,
        [EnumMember(Value = "p")] PersonsOnly,
        [EnumMember(Value = "c")] ContactsOnly,
    }

    /// <summary>
    /// Kind of address; Office is what a new customer or supplier gets.
    /// </summary>
    public enum Indicator
    {
        None = 0,
        [EnumMember(Value = "B")] Office = 1,
        [EnumMember(Value = "P")] Private = 2,
    }

    /// <summary>
    /// The contact person of a search hit; null when the hit is the person itself.
    /// </summary>
    public class SearchContact
    {
        public int ContactCode { get; set; }
        public string Name { get; set; }
        public string Email { get; set; }
        public string Telephone { get; set; }
    }
}
