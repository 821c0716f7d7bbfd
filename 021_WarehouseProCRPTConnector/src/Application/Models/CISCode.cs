/*
 * Holds a cis code with DateTime connect and expiration dates, unlike CRPT.CISCode, which keeps
 * them as strings.
 */
using System;

namespace WarehouseProCRPTConnector.Application.Models
{
    public class CISCode
    {
        public string cis { get; set; }
        public DateTime connectDate { get; set; }
        public DateTime expirationDate { get; set; }
    }
}
