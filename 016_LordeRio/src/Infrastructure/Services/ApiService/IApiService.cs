/*
 * Async contract to get from, or post string data to, a URL, each returning ApiResult<string>.
 */
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiService
{
    public interface IApiService
    {
        Task<ApiResult<string>> GetSomeDataAsync(string apiUrl);
        Task<ApiResult<string>> PostSomeDataAsync(string apiUrl, string data);
    }
}
