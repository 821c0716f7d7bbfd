namespace LordeRio.Infrastructure.Services.ApiService
{
    /// <summary>What a call brought back: its data on success, else why it failed.</summary>
    public class ApiResult<T>
    {
        public bool Success { get; set; }
        public T Data { get; set; }
        public string ErrorMessage { get; set; }
    }
}
