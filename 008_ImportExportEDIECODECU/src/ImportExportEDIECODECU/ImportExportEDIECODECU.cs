/*
 * A server type that inherits the ECOD EDI import/export base class unchanged, except for its own
 * type ID and the name that ToString returns.
 */
using System.Windows.Forms;
using Telbebex.Common;
using Telbebex.Data;
using TelbebexUtilityCenter;
using ImportExportEDIECODE;
using Telbebex.Nomenclatures;
using Telbebex.Setup;

namespace ImportExportEDIECODECU
{
    public class ImportExportEDIECODECU : ImportExportEDIECODE.ImportExportEDIECODE
    {
        public const string SERVER_TYPE_NAME = "Import/Export EDI ECOD ConsumerUnit";

        public ImportExportEDIECODECU()
        {
            // ID 249 distinguishes this variant from the Romania variant, which uses 248.
            ServerTypeID = 249;
        }

        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

    }
}
