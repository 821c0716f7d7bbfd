/*
 * Models six tax categories, A, B, C1, C2, C3 and D, as immutable objects. Each carries a code, a
 * sort position, a display name, a longer description and a decimal rate. Instances come only from
 * Create, which turns a TaxTypeZM member into its fixed texts and rate. The six static fields A to
 * D hold shared instances built through Create when the type initializes. EqualsCore and
 * GetHashCodeCore give the ValueObject base value equality over code, sort order, name and
 * description.
 */
using System;
using LordeRio.Infrastructure.Models.Common;
using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    public class TaxTypeZMValueObject : ValueObject<TaxTypeZMValueObject>
    {
        private readonly string _code;
        private readonly int _sortOrder;
        private readonly string _codeName;
        private readonly string _codeDescription;
        private readonly decimal _rate;

        /// <summary>
        /// Private, so Create is the only path that builds an instance and each category keeps the
        /// texts and rate assigned to it.
        /// </summary>
        private TaxTypeZMValueObject(string code, int sortOrder, string codeName, string codeDescription,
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
        /// A and B both carry 0.16M, which is 16 percent, and C1, C2, C3 and D carry zero. These
        /// static readonly fields must stay above the instance fields. Static initializers run in
        /// textual order, so moving them below would let Create read them as zero.
        /// </summary>
        private static readonly decimal RATE_A = 0.16M;
        private static readonly decimal RATE_B = 0.16M;
        private static readonly decimal RATE_C1 = 0;
        private static readonly decimal RATE_C2 = 0;
        private static readonly decimal RATE_C3 = 0;
        private static readonly decimal RATE_D = 0;

        /// <summary>
        /// CODE_NAME and CODE_DESCRIPTION constants are compile-time values, so their position
        /// relative to the instance fields does not affect what Create reads.
        /// </summary>
        private const string CODE_NAME_A = "Standard Rated 16%";
        private const string CODE_NAME_B = "Minimum Taxable Value(MTV)";
        private const string CODE_NAME_C1 = "Exports 0%";
        private const string CODE_NAME_C2 = "Zero-rating Local Purchases Order transactions 0%";
        private const string CODE_NAME_C3 = "Zero-rated by nature 0%";
        private const string CODE_NAME_D = "Exempt No tax charge";
        private const string CODE_DESCRIPTION_A = "Category applies to products and services which attract VAT at 16% by nature";
        private const string CODE_DESCRIPTION_B = "16% is charged on the Retail Price recommended by manufacturer of MTV goods.";
        private const string CODE_DESCRIPTION_C1 = "Applies to exports";
        private const string CODE_DESCRIPTION_C2 = "Applies to transactions involving customers or projects granted exemption from paying taxes";
        private const string CODE_DESCRIPTION_C3 = "Category applies to products and services which do not attract VAT at 16% by nature.";
        private const string CODE_DESCRIPTION_D = "The category applies to specific class of products and services exempted from VAT";

        /// <summary>
        /// Created once during type initialization, so code can share these six instances rather
        /// than calling Create for each use.
        /// </summary>
        public static readonly TaxTypeZMValueObject A = Create(TaxTypeZM.A);
        public static readonly TaxTypeZMValueObject B = Create(TaxTypeZM.B);
        public static readonly TaxTypeZMValueObject C1 = Create(TaxTypeZM.C1);
        public static readonly TaxTypeZMValueObject C2 = Create(TaxTypeZM.C2);
        public static readonly TaxTypeZMValueObject C3 = Create(TaxTypeZM.C3);
        public static readonly TaxTypeZMValueObject D = Create(TaxTypeZM.D);

        public static TaxTypeZMValueObject Create(TaxTypeZM taxType)
        {
            // The code is the enum member name, so TaxTypeZM.C2 gives "C2". The sort order is the
            // member's underlying integer value. Several categories share a rate of zero, so code,
            // name and description are what tell them apart.
            switch (taxType)
            {
                case TaxTypeZM.A:
                    return new TaxTypeZMValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_A,
                        codeDescription: CODE_DESCRIPTION_A,
                        rate: RATE_A
                    );
                case TaxTypeZM.B:
                    return new TaxTypeZMValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_B,
                        codeDescription: CODE_DESCRIPTION_B,
                        rate: RATE_B
                    );
                case TaxTypeZM.C1:
                    return new TaxTypeZMValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_C1,
                        codeDescription: CODE_DESCRIPTION_C1,
                        rate: RATE_C1
                    );
                case TaxTypeZM.C2:
                    return new TaxTypeZMValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_C2,
                        codeDescription: CODE_DESCRIPTION_C2,
                        rate: RATE_C2
                    );
                case TaxTypeZM.C3:
                    return new TaxTypeZMValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_C3,
                        codeDescription: CODE_DESCRIPTION_C3,
                        rate: RATE_C3
                    );
                case TaxTypeZM.D:
                    return new TaxTypeZMValueObject(
                        code: taxType.ToString(),
                        sortOrder: (int) taxType,
                        codeName: CODE_NAME_D,
                        codeDescription: CODE_DESCRIPTION_D,
                        rate: RATE_D
                    );
                // Hit when an integer cast to TaxTypeZM matches no named member. This throws
                // instead of returning an object with no rate or texts.
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        /// <summary>
        /// Equality needs code, sort order, name and description to match, and rate is not
        /// compared. C1 and C3 share rate zero but differ in code, so they compare unequal.
        /// </summary>
        protected override bool EqualsCore(TaxTypeZMValueObject other)
        {
            return _code == other._code
                   && _sortOrder == other._sortOrder
                   && _codeName == other._codeName
                   && _codeDescription == other._codeDescription;
        }

        protected override int GetHashCodeCore()
        {
            // unchecked makes the multiply-and-add wrap on overflow rather than throw. Starting
            // from 17, each field's hash is added after multiplying the running total by 31, so
            // the first step yields 527 plus the code's hash. The fields match those EqualsCore
            // compares, so equal objects get equal hashes.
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
