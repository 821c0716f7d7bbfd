/*
 * A second server type built on the same ECOD EDI base, differing only in its type ID and the name
 * that ToString returns.
 */
using System.Windows.Forms;
using Telbebex.Common;
using Telbebex.Data;
using TelbebexUtilityCenter;
using ImportExportEDIECODE;
using Telbebex.Nomenclatures;
using Telbebex.Setup;

namespace ImportExportEDIECODRomania
{
    public class ImportExportEDIECODRomania : ImportExportEDIECODE.ImportExportEDIECODE
    {
        public const string SERVER_TYPE_NAME = "Import/Export EDI ECOD – Kaufland RO";

        public ImportExportEDIECODRomania()
        {
            // The base qualifier reaches the same inherited ServerTypeID that the ConsumerUnit
            // variant sets without it; 248 keeps the two variants apart.
            base.ServerTypeID = 248;
        }

        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

    }
}
