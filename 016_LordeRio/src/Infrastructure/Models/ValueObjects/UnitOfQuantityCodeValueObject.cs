/*
 * Wraps one entry of the UnitOfQuantityCodes table by its string code rather than by an enum, so
 * the valid values are those the table holds. Code and Description read that entry's Code and
 * Name, and equality and hashing use Code alone.
 */
using System;
using LordeRio.Infrastructure.Models.Common;
using LordeRio.Infrastructure.Models.Data;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    /// <summary>A unit of quantity of UnitOfQuantityCodes, coded as there, e.g. "U" or "KG".</summary>
    public class UnitOfQuantityCodeValueObject : ValueObject<UnitOfQuantityCodeValueObject>
    {
        private readonly CodeInfo _codeInfo;

        private UnitOfQuantityCodeValueObject(CodeInfo codeInfo)
        {
            _codeInfo = codeInfo;
        }

        public string Code => _codeInfo.Code;

        public string Description => _codeInfo.Name;

        /// <summary>A code that UnitOfQuantityCodes does not hold throws ArgumentException.</summary>
        public static UnitOfQuantityCodeValueObject Create(string code)
        {
            // The code is checked before the lookup, so an unknown code fails with a message that
            // names it.
            if (!UnitOfQuantityCodes.Codes.ContainsKey(code))
            {
                throw new ArgumentException($"Invalid unit of quantity code: {code}");
            }
            return new UnitOfQuantityCodeValueObject(UnitOfQuantityCodes.Codes[code]);
        }

        protected override bool EqualsCore(UnitOfQuantityCodeValueObject other)
        {
            return Code == other.Code;
        }

        protected override int GetHashCodeCore()
        {
            return Code.GetHashCode();
        }
    }
}
