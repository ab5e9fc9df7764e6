/*
 * Data shapes for contact and person lookups. ContactRef is an immutable value key made of person
 * type, person code and contact code, with value equality and hashing so it can be compared or
 * used as a dictionary key. ContactSearchEntry pairs a person reference with optional bearing and
 * distance plus the found person and contact records. PersonSearchOptions carries search filters
 * with defaults, and CustomerContainer wraps a single Customer.
 */
using DRARODOR.Common.Mappings.Validation;

using System;

namespace DRARODOR.GarnoDor.WebApi.Models.Master
{
    public struct ContactRef : IContactRef, IPersonRef, IEquatable<ContactRef>
    {
        public ContactRef(PersonType personType, int personCode, int contactCode)
        {
            PersonType = personType;
            PersonCode = personCode;
            ContactCode = contactCode;
        }

        /// <summary>
        /// Defined through ==, so both operators always agree with Equals(ContactRef).
        /// </summary>
        public static bool operator !=(ContactRef first, ContactRef second) => !(first == second);

        public static bool operator ==(ContactRef first, ContactRef second) => first.Equals(second);
        public override bool Equals(object obj)
        {
            // A boxed ContactRef compares field by field; any other IContactRef is first reduced
            // to its ContactRef.
            if (obj is ContactRef cr)
                return Equals(cr);
            if (obj is IContactRef ir)
                return Equals(ir.ExtractContactRef());
            // Reached only when obj is neither a ContactRef nor an IContactRef, so the value-type
            // comparison finds different types or null and returns false.
            return base.Equals(obj);
        }

        public bool Equals(ContactRef other)
        {
            return PersonType.Equals(other.PersonType)
                    && PersonCode.Equals(other.PersonCode)
                    && ContactCode.Equals(other.ContactCode);
        }

        /// <summary>
        /// Mixes the same three fields that Equals compares, so equal refs hash equally; since *
        /// binds tighter than ^, each step is (hash * 53) ^ field, e.g. all-zero field hashes give
        /// 47*53 = 2491, then 132023, then 6997219.
        /// </summary>
        public override int GetHashCode()
        {
            int hash = 47;
            hash = hash * 53 ^ PersonType.GetHashCode();
            hash = hash * 53 ^ PersonCode.GetHashCode();
            hash = hash * 53 ^ ContactCode.GetHashCode();
            return hash;
        }

        /// <summary>
        /// Get-only and set only by the constructor; default(ContactRef) has every field at its
        /// type's default.
        /// </summary>
        public int ContactCode { get;}
        public int PersonCode { get;}
        public PersonType PersonType { get;}
    }

    public class ContactSearchEntry
    {
        public IPersonRef Reference { get; set; }
        public double? Bearing { get; set; }
        public double? Distance { get; set; }
        public SearchPerson Person { get; set; }
        public SearchContact Contact { get; set; }
    }

    public class SearchPerson
    {
		public PersonType PersonType { get; set; }
		public string CityCode1 { get; set; }
		public string CityCode2 { get; set; }
		public DateTime DateOfCreation { get; set; }
		public string Email { get; set; }
		public string Fax { get; set; }
		public int Id { get; set; }
		public string Internet { get; set; }
		public DateTime LastUpdateDate { get; set; }
		public string Name1 { get; set; }
		public string Name2 { get; set; }
		public string PostCode1 { get; set; }
		public string PostCode2 { get; set; }
		public string SortName { get; set; }
		public string Street { get; set; }
		public string Telephone { get; set; }
		public string Telex { get; set; }
		public string LanguageCode { get; set; }
		public double TurnoverCurrentYear { get; set; }
		public double TurnoverPreviousYear1 { get; set; }
		public double TurnoverPreviousYear2 { get; set; }
        public double? Latitude { get; set; }
        public double? Longitude { get; set; }        
    }

    public class PersonSearchOptions
    {
        /// <summary>
        /// Defaults search customers only, with at most 50 results, unless a caller changes them.
        /// </summary>
        public bool IncludeCustomers { get; set; } = true;
        public bool IncludeSuppliers { get; set; }
        public int MaxResults { get; set; } = 50;        
        public ContactSearchMode ContactSearchMode { get; set; }
    }

    public class CustomerContainer
    {
        public Customer Customer { get; set; }
    }
}
