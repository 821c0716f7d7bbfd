/*
 * Async contract that fetches notices with a NoticeRequest and returns a NoticeResponse.
 */
using LordeRio.Infrastructure.Models.JSON.Notices.SelectNotices;
using System.Threading.Tasks;

namespace LordeRio.Infrastructure.Services.ApiClients.NoticesApiClient
{
    public interface INoticesApiClient
    {
        Task<NoticeResponse> SelectNoticesAsync(NoticeRequest requestBody);
    }
}
