using System.Windows.Forms;
using Common;
using Database;
using DeviceServer;
using ImportExportEDIECODE;
using Nomenclatures;
using Setup;

namespace ImportExportEDIECODECU
{
    public class ImportExportEDIECODECU : ImportExportEDIECODE.ImportExportEDIECODE
    {
        public const string SERVER_TYPE_NAME = "Import/Export EDI ECOD ConsumerUnit";

        public ImportExportEDIECODECU()
        {
            // Keep this distinct from the Romanian variant's 248; apart from the name ToString
            // returns, the base module supplies all behaviour.
            ServerTypeID = 249;
        }

        public override string ToString()
        {
            return SERVER_TYPE_NAME;
        }

    }
}
