/*
 * Minimal logging contract: callers pass a message string to AddMessage.
 */
namespace LordeRio.Infrastructure.Services.Logger
{
    public interface ILogger
    {
        void AddMessage(string message);
    }
}
