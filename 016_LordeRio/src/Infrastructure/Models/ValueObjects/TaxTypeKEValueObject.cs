/*
 * Models five tax categories, A to E, as immutable objects. Each holds a code, a sort position, a
 * display name, a description and a decimal rate. The constructor is private, so Create is the
 * only way to build one. Create maps a TaxTypeKE member to its fixed name, description and rate,
 * and five shared instances built through it when the type initializes are exposed as A to E.
 * EqualsCore and GetHashCodeCore give the ValueObject base its equality and hashing from the same
 * four fields.
 */
using System;
using LordeRio.Infrastructure.Models.Common;
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    public class TaxTypeKEValueObject : ValueObject<TaxTypeKEValueObject>
    {
        private readonly string _code;
        private readonly int _sortOrder;
        private readonly string _codeName;
        private readonly string _codeDescription;
        private readonly decimal _rate;

        /// <summary>
        /// Private so that every instance comes from Create and stays tied to the name, description
        /// and rate fixed for its category.
        /// </summary>
        private TaxTypeKEValueObject(string code, int sortOrder, string codeName, string codeDescription,
            decimal rate)
        {
            _code = code;
            _sortOrder = sortOrder;
            _codeName = codeName;
            _codeDescription = codeDescription;
            _rate = rate;
        }

        public string Code => _code;
        public int SortOrder => _sortOrder;
        public string CodeName => _codeName;
        public string CodeDescription => _codeDescription;
        public decimal Rate => _rate;

        private static readonly string CodeClassification = "04";
        private static readonly string CodeClassificationName = "Tax Type";

        /// <summary>
        /// Rates are fractions, so 0.16M is 16 percent. These static readonly fields must stay
        /// declared above A to E, because static initializers run in textual order. If they were
        /// moved below, Create would read them while they still held zero.
        /// </summary>
        private static readonly decimal RATE_A = 0;
        private static readonly decimal RATE_B = 0.16M;
        private static readonly decimal RATE_C = 0;
        private static readonly decimal RATE_D = 0;
        private static readonly decimal RATE_E = 0.08M;

        private const string CODE_NAME_A = "A";
        private const string CODE_NAME_B = "B-16.00%";
        private const string CODE_NAME_C = "C";
        private const string CODE_NAME_D = "D";
        private const string CODE_NAME_E = "E";
        private const string CODE_DESCRIPTION_A = "A-Exempt";
        private const string CODE_DESCRIPTION_B = "B-16.00%";
        private const string CODE_DESCRIPTION_C = "C-0%";
        private const string CODE_DESCRIPTION_D = "D";
        private const string CODE_DESCRIPTION_E = "E-8%";

        /// <summary>
        /// Built once during type initialization, so callers can share these instances instead of
        /// calling Create again.
        /// </summary>
        public static readonly TaxTypeKEValueObject A = Create(TaxTypeKE.A);
        public static readonly TaxTypeKEValueObject B = Create(TaxTypeKE.B);
        public static readonly TaxTypeKEValueObject C = Create(TaxTypeKE.C);
        public static readonly TaxTypeKEValueObject D = Create(TaxTypeKE.D);
        public static readonly TaxTypeKEValueObject E = Create(TaxTypeKE.E);

        public static TaxTypeKEValueObject Create(TaxTypeKE taxType)
        {
            // The code is the enum member name, so TaxTypeKE.B gives "B". The sort order is the
            // member's underlying integer value.
            switch (taxType)
            {
                case TaxTypeKE.A:
                    return new TaxTypeKEValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_A,
                        codeDescription: CODE_DESCRIPTION_A,
                        rate: RATE_A
                    );
                case TaxTypeKE.B:
                    return new TaxTypeKEValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_B,
                        codeDescription: CODE_DESCRIPTION_B,
                        rate: RATE_B
                    );
                case TaxTypeKE.C:
                    return new TaxTypeKEValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_C,
                        codeDescription: CODE_DESCRIPTION_C,
                        rate: RATE_C
                    );
                case TaxTypeKE.D:
                    return new TaxTypeKEValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_D,
                        codeDescription: CODE_DESCRIPTION_D,
                        rate: RATE_D
                    );
                case TaxTypeKE.E:
                    return new TaxTypeKEValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_E,
                        codeDescription: CODE_DESCRIPTION_E,
                        rate: RATE_E
                    );
                // Reached when an integer is cast to TaxTypeKE but matches no named member, so
                // such a value throws instead of producing a category with no name or rate.
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Two instances are equal when code, sort order, name and description all match. Rate
        /// takes no part in the comparison, and GetHashCodeCore uses the same four fields, so equal
        /// instances hash alike.
        /// </summary>
        protected override bool EqualsCore(TaxTypeKEValueObject other)
        {
            return _code == other._code
                   && _sortOrder == other._sortOrder
                   && _codeName == other._codeName
                   && _codeDescription == other._codeDescription;
        }

        protected override int GetHashCodeCore()
        {
            // unchecked lets the arithmetic wrap on overflow instead of throwing. Each step
            // multiplies the running total by 31 and adds the next field's hash, so the first step
            // yields 17 * 31 = 527 plus the code's hash.
            unchecked
            {
                int hashCode = 17;
                hashCode = (hashCode * 31) + _code.GetHashCode();
                hashCode = (hashCode * 31) + _sortOrder.GetHashCode();
                hashCode = (hashCode * 31) + _codeName.GetHashCode();
                hashCode = (hashCode * 31) + _codeDescription.GetHashCode();
                return hashCode;
            }
        }
    }
}
