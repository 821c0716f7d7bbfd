using Newtonsoft.Json;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Reflection;
using TelbebexUtilityCenter;
using TelbebexUtilityCenter.Managers.Wrappers;
using WarehouseProCRPTConnector.Application.Models;
using WarehouseProCRPTConnector.Application.Models.CRPT;
using WarehouseProCRPTConnector.Client;
using WarehouseProCRPTConnector.Extensions;
using WarehouseProCRPTConnector.Helpers;
using CISCode = WarehouseProCRPTConnector.Application.Models.CISCode;

namespace WarehouseProCRPTConnector.Context
{
    /// <summary>
    /// The answers of the local API from the CRPT API: "/" the connector's state (versions, healthy CDN
    /// hosts, sign-in token, ECR token), "/check-code?code=…" the code's check, "/attach-to-tap" (a JSON
    /// body {cis, connectDate, expirationDate}) the code's connection to the tap, which needs the certificate.
    /// </summary>
    internal class CRPTContext
    {
        private readonly IServerLogManager _serverLogManager;
        private readonly bool _debug;
        private readonly CRPTClient _client;

        public CRPTContext(IServerLogManager serverLogManager, bool debug, CRPTClient client)
        {
            _serverLogManager = serverLogManager;
            _debug = debug;
            _client = client;
        }

        internal void ProcessBase(HttpListenerRequest request, ref RequestResult requestResult, ref RootModel rootModel)
        {
            LogRequest(request);
            MethodResult result = _client.UpdateCDNHosts();
            if (result.Success && X509.Loaded && _client.Token == null)
                result = _client.SignIn();
            rootModel.Base = new BaseDTO
            {
                Status = result.Success ? "OK" : result.Error,
                SoftwareVersion = typeof(DeviceServer).Assembly.GetName().Version.ToString(),
                ReleaseVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString(),
                CDNCount = _client.CDNCount,
                Token = _client.Token,
                ECRToken = _client.ECRToken
            };
            Answer(ref requestResult, rootModel);
        }

        internal void ProcessCheckCode(HttpListenerRequest request, ref RequestResult requestResult, ref RootModel rootModel)
        {
            LogRequest(request);
            string code = request.QueryString["code"];
            if (string.IsNullOrEmpty(code))
            {
                Error(ref requestResult, rootModel, HttpStatusCode.BadRequest, ErrorCodes.InvalidParameter, "Код маркировки не указан (code)");
                return;
            }
            MethodResult result = _client.CheckCodes(new List<string> { code });
            if (!result.Success)
            {
                Error(ref requestResult, rootModel, HttpStatusCode.BadGateway, ErrorCodes.CRPTError, result.Error);
                return;
            }
            CodeCheckResponseModel response = (CodeCheckResponseModel)result.Result;
            if (response.code != 0 || response.codes == null || response.codes.Count == 0)
            {
                Error(ref requestResult, rootModel, HttpStatusCode.BadGateway, ErrorCodes.CRPTError, response.description);
                return;
            }
            SingleCodeCheckModel checkedCode = response.codes[0];
            rootModel.DetailsByCIS = new DetailsByCISDTO
            {
                cis = checkedCode.cis,
                valid = checkedCode.valid,
                gtin = checkedCode.gtin,
                groupIds = checkedCode.groupIds,
                verified = checkedCode.verified,
                message = checkedCode.message,
                found = checkedCode.found,
                realizable = checkedCode.realizable,
                utilised = checkedCode.utilised,
                isBlocked = checkedCode.isBlocked,
                ogvs = checkedCode.ogvs == null ? null : string.Join(",", checkedCode.ogvs),
                errorCode = checkedCode.errorCode,
                expireDate = checkedCode.expireDate,
                productionDate = checkedCode.productionDate,
                isTracking = checkedCode.isTracking,
                isOwner = checkedCode.isOwner,
                sold = checkedCode.sold,
                packageType = checkedCode.packageType,
                grayZone = checkedCode.grayZone,
                innerUnitCount = checkedCode.innerUnitCount,
                mrp = checkedCode.mrp,
                reqId = response.reqId,
                reqTimestamp = response.reqTimestamp
            };
            Answer(ref requestResult, rootModel);
        }

        internal void ProcessAttachToTap(HttpListenerRequest request, ref RequestResult requestResult, ref RootModel rootModel)
        {
            LogRequest(request);
            if (!X509.Loaded)
            {
                Error(ref requestResult, rootModel, HttpStatusCode.Forbidden, ErrorCodes.ReadOnly, "Сертификат не загружен. Режим работы - только для чтения сроков годности");
                return;
            }
            CISCode code;
            try
            {
                using (StreamReader reader = new StreamReader(request.InputStream, request.ContentEncoding))
                    code = JsonConvert.DeserializeObject<CISCode>(reader.ReadToEnd());
            }
            catch (JsonException ex)
            {
                code = null;
                _serverLogManager.WriteException(ex, false);
            }
            if (string.IsNullOrEmpty(code?.cis))
            {
                Error(ref requestResult, rootModel, HttpStatusCode.BadRequest, ErrorCodes.InvalidParameter, "Ожидается {cis, connectDate, expirationDate}");
                return;
            }
            MethodResult result = _client.AttachToTap(code);
            rootModel.AttachToTap = new AttachToTapDTO { result = result.Success };
            if (result.Success)
                Answer(ref requestResult, rootModel);
            else
                Error(ref requestResult, rootModel, HttpStatusCode.BadGateway, ErrorCodes.CRPTError, result.Error);
        }

        private void LogRequest(HttpListenerRequest request)
        {
            if (_debug)
                _serverLogManager.WriteHtmlArea("Request: " + request.HttpMethod + " " + request.Url, false);
        }

        private static void Answer(ref RequestResult requestResult, RootModel rootModel)
        {
            requestResult.StatusCode = HttpStatusCode.OK;
            requestResult.Response = rootModel.Response();
        }

        private static void Error(ref RequestResult requestResult, RootModel rootModel, HttpStatusCode statusCode, ErrorCodes code, string message)
        {
            requestResult.StatusCode = statusCode;
            requestResult.Response = rootModel.ResponseWithError(code, message);
        }
    }
}
