using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using LordeRio.Models.Common;
using LordeRio.Models.WrapModel.SaveBranchUser;

namespace LordeRio.Models.Wrapper.SaveBranchUser
{
    /// <summary>
    /// SaveBranchUserWrapper class.
    /// </summary>
    /// <seealso cref="ModelWrapper{SaveBranchUserWrapModel}" />
    public class SaveBranchUserWrapper : ModelWrapper<SaveBranchUserWrapModel>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SaveBranchUserWrapper"/> class.
        /// </summary>
        /// <param name="model">The model.</param>
        public SaveBranchUserWrapper(SaveBranchUserWrapModel model) : base(model)
        {
        }

        /// <summary>
        /// Initializes the collection properties.
        /// </summary>
        /// <param name="model">The model.</param>
        protected override void InitializeCollectionProperties(SaveBranchUserWrapModel model)
        {

        }

        /// <summary>
        /// Initializes the complex properties.
        /// </summary>
        /// <param name="model">The model.</param>
        protected override void InitializeComplexProperties(SaveBranchUserWrapModel model)
        {

        }

        /// <summary>
        /// Gets or sets the Tin.
        /// </summary>
        /// <value>
        /// The Tin.
        /// </value>
        public string Tin
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of Tin.
        /// </summary>
        public string TinOriginal => GetOriginalValue<string>(nameof(Tin));

        /// <summary>
        /// Gets a value indicating whether this instance is Tin changed.
        /// </summary>
        public bool TinIsChanged => GetIsChanged(nameof(Tin));

        /// <summary>
        /// Gets or sets the BranchId.
        /// </summary>
        /// <value>
        /// The BranchId.
        /// </value>
        public string BranchId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of BranchId.
        /// </summary>
        public string BranchIdOriginal => GetOriginalValue<string>(nameof(BranchId));

        /// <summary>
        /// Gets a value indicating whether this instance is BranchId changed.
        /// </summary>
        public bool BranchIdIsChanged => GetIsChanged(nameof(BranchId));

        /// <summary>
        /// Gets or sets the user identifier.
        /// </summary>
        /// <value>
        /// The user identifier.
        /// </value>
        public string UserId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of UserId.
        /// </summary>
        public string UserIdOriginal => GetOriginalValue<string>(nameof(UserId));

        /// <summary>
        /// Gets a value indicating whether this instance is UserId changed.
        /// </summary>
        public bool UserIdIsChanged => GetIsChanged(nameof(UserId));

        /// <summary>
        /// Gets or sets the name of the user.
        /// </summary>
        /// <value>
        /// The name of the user.
        /// </value>
        public string UserName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of UserName.
        /// </summary>
        public string UserNameOriginal => GetOriginalValue<string>(nameof(UserName));

        /// <summary>
        /// Gets a value indicating whether this instance is UserName changed.
        /// </summary>
        public bool UserNameIsChanged => GetIsChanged(nameof(UserName));

        /// <summary>
        /// Gets or sets the address.
        /// </summary>
        /// <value>
        /// The address.
        /// </value>
        public string Address
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of Address.
        /// </summary>
        public string AddressOriginal => GetOriginalValue<string>(nameof(Address));

        /// <summary>
        /// Gets a value indicating whether this instance is Address changed.
        /// </summary>
        public bool AddressIsChanged => GetIsChanged(nameof(Address));

        /// <summary>
        /// Gets or sets the contact.
        /// </summary>
        /// <value>
        /// The contact.
        /// </value>
        public string Contact
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of Contact.
        /// </summary>
        public string ContactOriginal => GetOriginalValue<string>(nameof(Contact));

        /// <summary>
        /// Gets a value indicating whether this instance is Contact changed.
        /// </summary>
        public bool ContactIsChanged => GetIsChanged(nameof(Contact));

        /// <summary>
        /// Gets or sets the password.
        /// </summary>
        /// <value>
        /// The password.
        /// </value>
        public string Password
        {
            // Setting a new password leaves the value the wrapper started with readable through
            // PasswordOriginal.
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of Password.
        /// </summary>
        public string PasswordOriginal => GetOriginalValue<string>(nameof(Password));

        /// <summary>
        /// Gets a value indicating whether this instance is Password changed.
        /// </summary>
        public bool PasswordIsChanged => GetIsChanged(nameof(Password));

        /// <summary>
        /// Gets or sets the authority code.
        /// </summary>
        /// <value>
        /// The authority code.
        /// </value>
        public string AuthorityCode
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of AuthorityCode.
        /// </summary>
        public string AuthorityCodeOriginal => GetOriginalValue<string>(nameof(AuthorityCode));

        /// <summary>
        /// Gets a value indicating whether this instance is AuthorityCode changed.
        /// </summary>
        public bool AuthorityCodeIsChanged => GetIsChanged(nameof(AuthorityCode));

        /// <summary>
        /// Gets or sets the used yes no.
        /// </summary>
        /// <value>
        /// The used yes no.
        /// </value>
        public bool UsedYesNo
        {
            // UsedYesNo is a non-nullable bool. It always has a value, false unless set, so
            // Validate has nothing to require for it.
            get { return GetValue<bool>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of UsedYesNo.
        /// </summary>
        public bool UsedYesNoOriginal => GetOriginalValue<bool>(nameof(UsedYesNo));

        /// <summary>
        /// Gets a value indicating whether this instance is UsedYesNo changed.
        /// </summary>
        public bool UsedYesNoIsChanged => GetIsChanged(nameof(UsedYesNo));

        /// <summary>
        /// Gets or sets the remark.
        /// </summary>
        /// <value>
        /// The remark.
        /// </value>
        public string Remark
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets the original value of Remark.
        /// </summary>
        public string RemarkOriginal => GetOriginalValue<string>(nameof(Remark));

        /// <summary>
        /// Gets a value indicating whether this instance is Remark changed.
        /// </summary>
        public bool RemarkIsChanged => GetIsChanged(nameof(Remark));

        /// <summary>
        /// Gets or sets the name of the registrant.
        /// </summary>
        /// <value>
        /// The name of the registrant.
        /// </value>
        public string RegistrantName
        {
            // RegistrantName, RegistrantId, ModifierName and ModifierId have no Original or
            // IsChanged counterparts, unlike the fields above, and Validate does not check them.
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets or sets the registrant identifier.
        /// </summary>
        /// <value>
        /// The registrant identifier.
        /// </value>
        public string RegistrantId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets or sets the name of the modifier.
        /// </summary>
        /// <value>
        /// The name of the modifier.
        /// </value>
        public string ModifierName
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Gets or sets the modifier identifier.
        /// </summary>
        /// <value>
        /// The modifier identifier.
        /// </value>
        public string ModifierId
        {
            get { return GetValue<string>(); }
            set { SetValue(value); }
        }

        /// <summary>
        /// Validates the specified context.
        /// </summary>
        /// <param name="validationContext">The validation context.</param>
        /// <returns></returns>
        public override IEnumerable<ValidationResult> Validate(ValidationContext validationContext)
        {
            // Results are produced lazily and in field order, and are seen only as the caller
            // enumerates. IsNullOrEmpty treats a whitespace-only value as present. Address,
            // Contact, AuthorityCode, Remark and the registrant and modifier fields are optional
            // here.
            if (string.IsNullOrEmpty(this.Tin))
            {
                yield return new ValidationResult($"Tin is required", new[] { nameof(this.Tin) });
            }
            else if (this.Tin.Length != 9)
            {
                // This check runs only when a TIN is present, so a missing one gives a single
                // message. Length counts characters: exactly 9 passes, and 8 or 10 fails.
                yield return new ValidationResult($"Please enter a valid TIN that is 9 digits long", new[] { nameof(this.Tin) });
            }
            if (string.IsNullOrEmpty(this.BranchId))
            {
                yield return new ValidationResult($"BranchId is required", new[] { nameof(this.BranchId) });
            }
            else if (this.BranchId.Length != 2)
            {
                // BranchId must be exactly 2 characters once present. For example, "01" passes
                // while "1" fails.
                yield return new ValidationResult($"Please enter a valid BranchId that is 2 digits long", new[] { nameof(this.BranchId) });
            }
            // UserId, UserName and Password are checked only for presence. Any non-empty string
            // passes, with no length or format rule.
            if (string.IsNullOrEmpty(this.UserId))
            {
                yield return new ValidationResult($"UserId is required", new[] { nameof(this.UserId) });
            }
            if (string.IsNullOrEmpty(this.UserName))
            {
                yield return new ValidationResult($"UserName is required", new[] { nameof(this.UserName) });
            }
            if (string.IsNullOrEmpty(this.Password))
            {
                yield return new ValidationResult($"Password is required", new[] { nameof(this.Password) });
            }
        }
    }
}
