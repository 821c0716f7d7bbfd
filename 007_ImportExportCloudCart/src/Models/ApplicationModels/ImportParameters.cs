/*
 * Carries import settings as a struct, so each method gets its own copy. ImportManager reads
 * ImportQuantities, ObjectName, StatusesToProcess and DocumentType.
 */
using System.Collections.Generic;
using TelbebexUtilityCenter;

namespace ImportExportCloudCart.Models.ApplicationModels
{
    internal struct ImportParameters
    {
        internal bool ImportQuantities { get; set; }

        internal string ObjectName { get; set; }

        internal int OperType { get; set; }

        internal List<string> StatusesToProcess { get; set; }

        internal bool IgnoreInvalidItems { get; set; }

        internal MIOperation DocumentType { get; set; }
    }
}
