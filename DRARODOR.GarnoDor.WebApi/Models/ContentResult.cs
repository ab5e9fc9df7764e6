/*
 * Generic result envelope carrying a status, a typed payload, and validation messages grouped by
 * string key.
 */
using DRARODOR.Common.Mappings.Validation;

using System.Collections.Generic;

namespace DRARODOR.GarnoDor.WebApi.Models
{
    public struct ContentResult<T>
    {
        public ServiceResultType Status { get; set; }

        public T Data { get; set; }

        public IEnumerable<KeyValuePair<string, IEnumerable<ModelStateError>>> Messages { get; set; }
    }
}
