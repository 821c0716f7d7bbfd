using Newtonsoft.Json;
using WarehouseProCRPTConnector.Application.Models;

namespace WarehouseProCRPTConnector.Extensions
{
    internal static class RootModelExtensions
    {
        private static readonly JsonSerializerSettings Settings = new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore };

        /// <summary>The answer's JSON; parts left empty are left out.</summary>
        internal static string Response(this RootModel rootModel)
        {
            return JsonConvert.SerializeObject(rootModel, Settings);
        }

        /// <summary>The answer's JSON with this error; the model itself is left as it is.</summary>
        internal static string ResponseWithError(this RootModel rootModel, ErrorCodes code, string message)
        {
            return new RootModel
            {
                Error = new ErrorDTO { Code = (int)code, Message = message },
                Base = rootModel.Base,
                DetailsByCIS = rootModel.DetailsByCIS,
                AttachToTap = rootModel.AttachToTap
            }.Response();
        }
    }
}
