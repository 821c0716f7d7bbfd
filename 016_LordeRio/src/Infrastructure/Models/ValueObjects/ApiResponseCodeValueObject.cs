/*
 * Turns a response-code key into an immutable value holding its code, system and description,
 * compared by content rather than by reference. Create is the checked entry point: it looks the
 * key up in ApiResponseCodes.Codes and copies that entry's three values, so callers never build
 * one from loose strings. EqualsCore and GetHashCodeCore both use the same three fields.
 */
using LordeRio.Infrastructure.Models.Common;
using LordeRio.Infrastructure.Models.Data;
using System;

namespace LordeRio.Infrastructure.Models.ValueObjects
{
    public class ApiResponseCodeValueObject : ValueObject<ApiResponseCodeValueObject>
    {
        private readonly string _code;
        private readonly string _system;
        private readonly string _description;

        public ApiResponseCodeValueObject(string code, string system, string description)
        {
            _code = code;
            _system = system;
            _description = description;
        }

        public string Code => _code;
        public string System => _system;
        public string Description => _description;

        public static ApiResponseCodeValueObject Create(string apiResponseCode)
        {
            // An unknown key fails here with an ArgumentException naming it, instead of a later
            // lookup failure.
            if (!ApiResponseCodes.Codes.ContainsKey(apiResponseCode))
            {
                throw new ArgumentException($"Invalid api response code: {apiResponseCode}");
            }

            // The stored values come from the table entry, not from the argument.
            var codeInfo = ApiResponseCodes.Codes[apiResponseCode];
            return new ApiResponseCodeValueObject(codeInfo.Code, codeInfo.System, codeInfo.Description);
        }

        protected override bool EqualsCore(ApiResponseCodeValueObject other)
        {
            // Ordinal string comparison, so codes differing only in letter case are not equal.
            return _code == other._code &&
                   _system == other._system &&
                   _description == other._description;
        }

        protected override int GetHashCodeCore()
        {
            // Unchecked lets the multiply-and-add wrap on overflow instead of throwing.
            unchecked
            {
                int hash = 17;
                hash = hash * 31 + _code.GetHashCode();
                hash = hash * 31 + _system.GetHashCode();
                hash = hash * 31 + _description.GetHashCode();
                return hash;
            }
        }
    }
}
