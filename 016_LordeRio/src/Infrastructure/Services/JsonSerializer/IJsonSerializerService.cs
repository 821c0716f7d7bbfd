/*
 * Generic contract that turns objects into JSON strings and back.
 */
namespace LordeRio.Infrastructure.Services.JsonSerializer
{
    public interface IJsonSerializerService
    {
        string Serialize<T>(T obj);
        T Deserialize<T>(string json);
    }
}
