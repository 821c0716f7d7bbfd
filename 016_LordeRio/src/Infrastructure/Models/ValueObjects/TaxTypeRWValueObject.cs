using LordeRio.Infrastructure.Models.Enums;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>
    /// A Rwandan tax type, coded by its letter. Rate is a fraction: B is the 18 % VAT (0.18), A, C
    /// and D carry no tax.
    /// </summary>
    public class TaxTypeRWValueObject : EnumValueObject<TaxTypeRWValueObject, TaxTypeRW>
    {
        private const decimal RATE_B = 0.18M;

        private TaxTypeRWValueObject(TaxTypeRW value) : base(value)
        {
        }

        public override string Code => Value.ToString();

        public decimal Rate => Value == TaxTypeRW.B ? RATE_B : 0;

        public static readonly TaxTypeRWValueObject A = Create(TaxTypeRW.A);
        public static readonly TaxTypeRWValueObject B = Create(TaxTypeRW.B);
        public static readonly TaxTypeRWValueObject C = Create(TaxTypeRW.C);
        public static readonly TaxTypeRWValueObject D = Create(TaxTypeRW.D);

        public static TaxTypeRWValueObject Create(TaxTypeRW taxType)
        {
            return new TaxTypeRWValueObject(taxType);
        }
    }
}
