using System;
using System.Diagnostics.Contracts;
using System.Globalization;
using System.Text.Json.Serialization;
using DRARODOR.Common.Mappings;
using DRARODOR.GarnoDor.WebApi.Resources;

namespace DRARODOR.GarnoDor.WebApi.Models.Master
{
    /// <summary>
    /// Represents a reference to an person.
    /// </summary>
    public struct PersonRef : IPersonRef, IEquatable<PersonRef>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PersonRef"/> struct.
        /// </summary>
        /// <param name="personType">Type of the person.</param>
        /// <param name="personCode">The person code.</param>
        [JsonConstructor]
        public PersonRef(PersonType personType, int personCode)
        {
            this.PersonType = personType;
            this.PersonCode = personCode;
        }

        /// <summary>
        /// Implements the operator !=.
        /// </summary>
        /// <param name="first">The first.</param>
        /// <param name="second">The second.</param>
        /// <returns></returns>
        [PureAttribute]
        public static bool operator !=(PersonRef first, PersonRef second)
        {
            // Defined through == so that the two operators can never disagree about equality.
            return !(first == second);
        }

        /// <summary>
        /// Implements the operator ==.
        /// </summary>
        /// <param name="first">The first.</param>
        /// <param name="second">The second.</param>
        /// <returns></returns>
        [PureAttribute]
        public static bool operator ==(PersonRef first, PersonRef second)
        {
            // Equality depends only on PersonType and PersonCode, so two references built
            // separately with the same pair compare equal.
            return first.Equals(second);
        }

        /// <summary>
        /// Determines whether the specified <see cref="object" />, is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="object" /> to compare with this instance.</param>
        /// <returns>
        ///   <c>true</c> if the specified <see cref="object" /> is equal to this instance; otherwise, <c>false</c>.
        /// </returns>
        [PureAttribute]
        public override bool Equals(object obj)
        {
            // A boxed PersonRef is unboxed and compared by value rather than by reference.
            if (obj is PersonRef)
            {
                var o = (PersonRef)obj;
                return this.Equals(o);
            }
            else if (obj is IPersonRef o)
            {
                return this.Equals(o.ExtractPersonRef());
            }
            else
            {
                // Anything that is neither a PersonRef nor an IPersonRef, including null, falls
                // back to the default value-type comparison.
                return base.Equals(obj);
            }
        }

        /// <summary>
        /// Determines whether the specified <see cref="PersonRef" />, is equal to this instance.
        /// </summary>
        /// <param name="other">The <see cref="PersonRef" /> to compare with this instance.</param>
        /// <returns>
        ///   <c>true</c> if the specified <see cref="PersonRef" /> is equal to this instance; otherwise, <c>false</c>.
        /// </returns>
        [PureAttribute]
        public bool Equals(PersonRef other)
        {
            // The type is compared first, so equal codes with different person types never count
            // as equal.
            if (this.PersonType.Equals(other.PersonType))
            {
                return this.PersonCode.Equals(other.PersonCode);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>
        /// A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table. 
        /// </returns>
        public override int GetHashCode()
        {
            // The multiplications may overflow, and unchecked makes them wrap instead of throwing
            // in a checked build.
            unchecked
            {
                // Only the two fields that Equals compares are mixed in, which keeps equal
                // references on equal hash codes.
                return ((47 * 53) ^ this.PersonType.GetHashCode()) * 53 ^ this.PersonCode;
            }
        }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        [PureAttribute]
        public override string ToString()
        {
            // Uses default(EnumValueFormat), which may differ from the Short default that
            // ToPersonRefString applies when the argument is omitted.
            return this.ToPersonRefString(default(EnumValueFormat));
        }

        /// <summary>
        /// Parses a raw value into an IPersonRef.
        /// </summary>
        /// <param name="raw">The raw.</param>
        /// <param name="culture">The culture.</param>
        /// <param name="pRef">After the method returns, the pRef.</param>
        /// <param name="defaultType">The default type.</param>
        /// <returns></returns>
        [PureAttribute]
        public static bool TryParse(string raw, IFormatProvider culture, out PersonRef pRef, PersonType defaultType = PersonType.Unknown)
        {
            // A null or empty input yields the default reference and false without any parsing.
            if (!string.IsNullOrEmpty(raw))
            {
                var personCode = 0;
                var type = defaultType;
                // Only the first dash splits the text; the part before it is the type and the part
                // after it is the code, as in "X-42".
                var dashIndex = raw.IndexOf('-');
                if (dashIndex != -1)
                {
                    // A failed number parse leaves personCode at 0, which makes the final check
                    // return false.
                    int.TryParse(raw.Substring(dashIndex + 1), NumberStyles.Integer, culture, out personCode);
                    type = CharEnumHelper.FromValue<PersonType>(raw.Substring(0, dashIndex));
                }
                else
                {
                    // Without a dash the whole text is read as the code and the type stays
                    // defaultType.
                    int.TryParse(raw, NumberStyles.Integer, culture, out personCode);
                }

                // pRef is filled even when false is returned, so callers can still inspect a
                // partly parsed value.
                pRef = new PersonRef(type, personCode);
                // Success needs a positive code and a known type, so "0" or "-5" without a type
                // prefix fails unless defaultType is known and the code is above 0.
                return (personCode > 0) && (type != PersonType.Unknown);
            }

            // The out parameter must be assigned on every path before returning.
            pRef = default(PersonRef);
            return false;
        }

        /// <summary>
        /// Gets the type of the person that is referenced.
        /// </summary>
        /// <value>
        /// The type of the person.
        /// </value>
        public PersonType PersonType { get; }

        /// <summary>
        /// Gets the person code.
        /// </summary>
        /// <value>
        /// The person code.
        /// </value>
        public int PersonCode { get; }
    }

    /// <summary>
    /// Extensions for <see cref="IPersonRef"/>.
    /// </summary>
    public static class ReferenceExtensions
    {
        /// <summary>
        /// Extracts the person reference.
        /// </summary>
        /// <param name="refObj">The reference object.</param>
        /// <returns></returns>
        [PureAttribute]
        public static PersonRef ExtractPersonRef(this IPersonRef refObj)
        {
            // Copies only type and code, so the result compares by value regardless of the source
            // object's other fields.
            return new PersonRef(refObj.PersonType, refObj.PersonCode);
        }

        /// <summary>
        /// Serializes this <see cref="IPersonRef"/> as string.
        /// </summary>
        /// <param name="refObj">The reference object.</param>
        /// <param name="format">The format.</param>
        /// <returns></returns>
        [PureAttribute]
        public static string ToPersonRefString(this IPersonRef refObj, EnumValueFormat format = EnumValueFormat.Short)
        {
            // Produces "type-code", the same shape TryParse splits on the first dash.
            return string.Format("{0}-{1}", CharEnumHelper.Format<PersonType>(refObj.PersonType, format), refObj.PersonCode);
        }

        /// <summary>
        /// Extracts the contact reference.
        /// </summary>
        /// <param name="refObj">The reference object.</param>
        /// <returns></returns>
        [PureAttribute]
        public static ContactRef ExtractContactRef(this IContactRef refObj)
        {
            // Copies the contact code along with the person pair, so the resulting ContactRef
            // keeps all three values.
            return new ContactRef(refObj.PersonType, refObj.PersonCode, refObj.ContactCode);
        }

        /// <summary>
        /// Gets the display name.
        /// </summary>
        /// <param name="pt">The pt.</param>
        /// <returns></returns>
        public static string GetDisplayName(this PersonType pt)
        {
            // Any value other than Customer or Supplier, including undefined numeric values, shows
            // the Unknown text.
            switch (pt)
            {
                case PersonType.Customer:
                    return ModelResources.PersonType_Customer;

                case PersonType.Supplier:
                    return ModelResources.PersonType_Supplier;

                case PersonType.Unknown:
                default:
                    return ModelResources.Unknown;
            }
        }
    }
}
