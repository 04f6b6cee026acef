using System;
using System.Threading.Tasks;
using Spring.Json;
using Spring.Rest.Client;

namespace Ralbezo.DeviceUtility
{
    /// <summary>A RestTemplate whose *Async calls run on the caller's thread and return a finished (or faulted) task.</summary>
    public class SyncRestTemplate : RestTemplate
    {
        public override Task<T> GetForObjectAsync<T>(Uri url)
        {
            return Run(() => GetForObject<T>(url));
        }

        public override Task<T> PostForObjectAsync<T>(Uri url, object request)
        {
            return Run(() => PostForObject<T>(url, request));
        }

        private static Task<T> Run<T>(Func<T> call)
        {
            TaskCompletionSource<T> result = new TaskCompletionSource<T>();
            try
            {
                result.SetResult(call());
            }
            catch (Exception e)
            {
                result.SetException(e);
            }
            return result.Task;
        }
    }

    /// <summary>Lets the JSON converter hand back JSON objects as they were parsed.</summary>
    public class JsonObjectDeserializer : IJsonDeserializer
    {
        public object Deserialize(JsonValue value, JsonMapper mapper)
        {
            return value as JsonObject;
        }
    }
}
