using System;
using System.Collections.Generic;

namespace DRARODOR.Common.Mappings.Validation
{
    /// <summary>
    /// Outcome of a service call as the server reports it in "status". 0 is no success, so a reply
    /// that could not be read never counts as one.
    /// </summary>
    public enum ServiceResultType
    {
        Unknown = 0,
        Success,
        NotFound,
        Invalid,
        BadRequest,
        Unauthorized,
        Forbidden,
        InternalError,
    }

    public class ServiceResult<T>
    {
        public ServiceResult(ServiceResultType resultType)
            : this(resultType, default, null)
        {
        }

        public ServiceResult(ServiceResultType resultType, T? data, IModelStateDictionary? modelState)
        {
            ResultType = resultType;
            Data = data;
            ModelState = modelState ?? new SimpleModelStateDictionary();
        }

        public ServiceResultType ResultType { get; }

        public T? Data { get; }

        public IModelStateDictionary ModelState { get; }
    }

    /// <summary>
    /// Errors per field; the key "" stands for the whole model.
    /// </summary>
    public interface IModelStateDictionary : IReadOnlyDictionary<string, List<ModelStateError>>
    {
        void AddErrorForField(string key, Exception exception);

        void AddErrorForField(string key, ModelStateError error);
    }

    public class SimpleModelStateDictionary : Dictionary<string, List<ModelStateError>>, IModelStateDictionary
    {
        public void AddErrorForField(string key, Exception exception)
            => AddErrorForField(key, new ModelStateError { ErrorMessage = exception.Message, Exception = exception });

        public void AddErrorForField(string key, ModelStateError error)
        {
            if (!TryGetValue(key, out var list))
            {
                this[key] = list = new List<ModelStateError>();
            }
            list.Add(error);
        }
    }

    public class ModelStateError
    {
        public string? ErrorMessage { get; set; }

        [System.Text.Json.Serialization.JsonIgnore]
        public Exception? Exception { get; set; }

        public override string? ToString() => ErrorMessage ?? Exception?.Message;
    }
}
