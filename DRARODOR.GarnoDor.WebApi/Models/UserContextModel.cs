/*
 * Decides whether a user may use a named target. UserContextModel holds per-target rights as
 * name/rights pairs; the CheckAccess overloads chain from context to rights list to one target's
 * rights. TryFindTarget resolves a slash-separated name by trying it, then each shorter parent
 * path, then the root ".", so rights granted on a parent apply to its children unless a child has
 * its own entry.
 */
using DRARODOR.Common.Mappings.Validation;

using System;
using System.Collections.Generic;
using System.Linq;

namespace DRARODOR.GarnoDor.WebApi.Models
{    

    public class UserContextRights
    {
        public bool Any { get; set; }

        public bool Read { get; set; }

        public bool Write { get; set; }

        public bool Search { get; set; }
    }

    public class UserContextModel
    {       
        public string UserName { get; set; }

        public string Type { get; set; }

        public IEnumerable<KeyValuePair<string, UserContextRights>> AccessRights { get; set; }

        public IEnumerable<KeyValuePair<string,object>> Options { get; set; }

        public bool IsAdmin { get; set; }
    }


    public static class ConfigExtensions
    {
        /// <summary>
        /// A null context passes a null rights list, which makes the check return false.
        /// </summary>
        public static bool CheckAccess(this UserContextModel ctx, string tarName, AccessRights right = AccessRights.Any) =>
            CheckAccess(ctx?.AccessRights, tarName, right);

        public static bool CheckAccess(this IEnumerable<KeyValuePair<string, UserContextRights>> access, string tarName, AccessRights right = AccessRights.Any)
        {
            if (!TryFindTarget(access, tarName, out var tar))
                return false;
            return CheckAccess(tar, right);
        }

        /// <summary>
        /// The Any flag must be set first; then every Read, Write or Search bit present in right
        /// must be granted by the matching property.
        /// </summary>
        public static bool CheckAccess(this UserContextRights tar, AccessRights right = AccessRights.Any)
        {
            if (tar == null || !tar.Any)
                return false;
            if ((right & AccessRights.Read) != 0 && !tar.Read)
                return false;
            if ((right & AccessRights.Write) != 0 && !tar.Write)
                return false;
            if ((right & AccessRights.Search) != 0 && !tar.Search)
                return false;
            return true;
        }

        public static bool TryFindTarget(IEnumerable<KeyValuePair<string, UserContextRights>> access, string tarName, out UserContextRights tar)
        {
            if (access == null)
            {
                tar = null;
                return false;
            }
            // A null or empty name means the root "."; a leading "./" is dropped so "./a" and "a"
            // find the same entry.
            if (String.IsNullOrEmpty(tarName)) tarName = ".";
            if (tarName.StartsWith("./")) tarName = tarName.Substring(2);

            Func<string, UserContextRights> finder;
            // A dictionary looks up with its own key comparer; any other sequence is searched
            // ordinally ignoring case, and a missing key yields a default pair whose null Value
            // means not found.
            if (access is IDictionary<string, UserContextRights> accessDict)
                finder = n => accessDict.TryGetValue(n, out var x) ? x : null;
            else
                finder = n => access.FirstOrDefault(kvp => String.Equals(kvp.Key, n, StringComparison.OrdinalIgnoreCase)).Value;

            // Walks toward the root: "a/b/c" tries "a/b/c", "a/b", "a", then "." and gives up. An
            // entry stored with null rights counts as absent.
            do
            {
                tar = finder(tarName);
                if (tar != null) return true;
                var pind = tarName.LastIndexOf("/");
                if (pind != -1)
                    tarName = tarName.Substring(0, pind);
                else if (tarName != ".")
                    tarName = ".";
                else
                    break;
            } while (true);
            tar = null;
            return false;
        }
    }


}
