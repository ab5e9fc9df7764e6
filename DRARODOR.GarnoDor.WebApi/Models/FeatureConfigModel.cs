/*
 * Plain data holders for a feature configuration: server language with its date separator, a
 * registration code, active integer ids, own country codes and named boolean options.
 */
using DRARODOR.Common.Mappings.Validation;

using System.Collections.Generic;

namespace DRARODOR.GarnoDor.WebApi.Models
{
    public class FeatureConfigModel
    {
        public ServerLanguage ServerLang { get; set; }

        public string RegistrationCode { get; set; }

        public IEnumerable<int> GlobalActives { get; set; }

        public IEnumerable<string> OwnCountryCodes { get; set; }

        public IEnumerable<KeyValuePair<string, bool>> Options { get; set; }       
    }

    public class ServerLanguage
    {
        public string Name { get; set; }

        public string DateSeparator { get; set; }
    }
}
