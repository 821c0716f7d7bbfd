/*
 * Passes straight through to Newtonsoft.Json's JsonConvert with default settings, so names, null
 * handling and errors on bad input follow that library.
 */
using Newtonsoft.Json;

namespace LordeRio.Infrastructure.Services.JsonSerializer
{
    /// <summary>JSON by the models' [DataMember] names.</summary>
    public class JsonSerializerService : IJsonSerializerService
    {
        public string Serialize<T>(T obj)
        {
            return JsonConvert.SerializeObject(obj);
        }

        public T Deserialize<T>(string json)
        {
            return JsonConvert.DeserializeObject<T>(json);
        }
    }
}
