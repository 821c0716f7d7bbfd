using System.Collections.Generic;
using SelnoLor.Models;
using SelnoLor.Models.WhProDB;
using TelbebexUtilityCenter;

namespace SelnoLor.Helper
{
    /// <summary>
    /// What the manager's session holds: the choices made in its window, which the warehouse
    /// writes use (a window opened again starts from the last ones), and the lots in stock with
    /// what the stock checks have reserved of them.
    /// </summary>
    public static class SessionDataManager
    {
        private static Operator currentOperator;
        private static WhObject currentWhObject;
        private static PaymentType currentPaymentType;

        /// <summary>Whether the warehouse keeps its stock in lots.</summary>
        public static bool IsLotDb => GlobalData.WHPro.config.Lot;

        public static List<StoreRow> LotList { get; set; } = new List<StoreRow>();

        public static RegistrationObject CurrentRegistrationObject { get; set; }

        public static Operator CurrentOperator
        {
            get => currentOperator;
            set { currentOperator = value; LastSelectedOperatorId = value?.Id ?? LastSelectedOperatorId; }
        }

        public static WhObject CurrentWhObject
        {
            get => currentWhObject;
            set { currentWhObject = value; LastSelectedObjectId = value?.Id ?? LastSelectedObjectId; }
        }

        public static PaymentType CurrentPaymentType
        {
            get => currentPaymentType;
            set { currentPaymentType = value; LastSelectedPaymentTypeId = value?.Id ?? LastSelectedPaymentTypeId; }
        }

        public static int LastSelectedOperatorId { get; private set; }
        public static int LastSelectedObjectId { get; private set; }
        public static int LastSelectedPaymentTypeId { get; private set; }
    }
}
