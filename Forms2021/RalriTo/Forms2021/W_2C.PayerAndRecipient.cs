/*
 * The partial W_2C class exposes its employer and employee fields through explicit IFireFormPayer
 * and IFireFormRecipient implementations, and caps the correction fields to fixed lengths.
 * Validate clears earlier results and records required-field checks in _formErrors. It also lists
 * each field name in _payerFields or _recipientFields, then runs payer, recipient and form-level
 * validation. Failing results are grouped by field into a JSON-style string with per-group
 * validity flags and a combined "form" entry, and returned with the form's Id. PayerToField and
 * RecipientToField map interface property names back to this class's property names.
 */
using FireFormCode;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using System;
using System.Collections.Generic;
using System.Linq;

namespace RalriTo.Forms2021
{
    public partial class W_2C : IW_2C
    {
        #region Properties

        //other form fields

        public string Tax_year_ { get => _Tax_year_?.Truncate(4); set => _Tax_year_ = value?.Truncate(4); }

        /// <summary>
        /// The length cap is applied on both set and get, so a value over 250 characters is cut on
        /// the way in and stays cut; null passes through unchanged because of the ?. operator.
        /// </summary>
        public string Prev_Initiat_ { get => _Prev_Initiat_?.Truncate(250); set => _Prev_Initiat_ = value?.Truncate(250); }

        public string Employees_prev_name_ { get => _Employees_prev_name_?.Truncate(250); set => _Employees_prev_name_ = value?.Truncate(250); }

        /// <summary>
        /// Nullable, so "not answered" (null) is kept apart from an explicit false.
        /// </summary>
        public bool? Corrected_SSN_ { get; set; }

        public string Prev_suff_ { get => _Prev_suff_?.Truncate(25); set => _Prev_suff_ = value?.Truncate(25); }

        /// <summary>
        /// Capped at 11 characters, the same way as the other correction fields.
        /// </summary>
        public string Employees_prev_SSN_ { get => _Employees_prev_SSN_?.Truncate(11); set => _Employees_prev_SSN_ = value?.Truncate(11); }


        /// <summary>
        /// Explicit implementations are reachable only through an interface-typed reference, and
        /// each one reads and writes the class property directly, so both views always show the
        /// same value.
        /// </summary>
        string IFireFormPayer.TinNumber { get => Employers_FED_EIN_; set => Employers_FED_EIN_ = value; }

        string IFireFormPayer.Name { get => Employers_name_; set => Employers_name_ = value; }

        string IFireFormPayer.StreetAddress { get => Employers_address1_; set => Employers_address1_ = value; }

        string IFireFormPayer.StreetAddress2 { get => Employers_address2_; set => Employers_address2_ = value; }

        string IFireFormPayer.City { get => Employers_city_; set => Employers_city_ = value; }

        string IFireFormPayer.State { get => Employers_state_; set => Employers_state_ = value; }

        string IFireFormPayer.PostalCode { get => Employers_code_; set => Employers_code_ = value; }

        string IFireFormPayer.Country { get => Employers_country_; set => Employers_country_ = value; }

        string IFireFormPayer.PhoneNumber { get => Employers_phone_; set => Employers_phone_ = value; }

        string IFireFormPayer.Email { get => Employers_email_; set => Employers_email_ = value; }

        /// <summary>
        /// Both interfaces declare TinNumber; here it maps to the employee SSN, while the payer's
        /// TinNumber maps to the employer EIN.
        /// </summary>
        string IFireFormRecipient.TinNumber { get => Employees_SSN_; set => Employees_SSN_ = value; }

        string IFireFormRecipient.FirstName { get => Employees_first_; set => Employees_first_ = value; }

        string IFireFormRecipient.MiddleName { get => Initiat_; set => Initiat_ = value; }

        string IFireFormRecipient.LastName { get => Employees_last_; set => Employees_last_ = value; }

        string IFireFormRecipient.Suffix { get => Suff_; set => Suff_ = value; }

        string IFireFormRecipient.StreetAddress1 { get => Employees_address1_; set => Employees_address1_ = value; }

        string IFireFormRecipient.StreetAddress2 { get => Employees_address2_; set => Employees_address2_ = value; }

        string IFireFormRecipient.City { get => Employees_city_; set => Employees_city_ = value; }

        string IFireFormRecipient.State { get => Employees_state_; set => Employees_state_ = value; }

        string IFireFormRecipient.PostalCode { get => Employees_code_; set => Employees_code_ = value; }

        string IFireFormRecipient.Country { get => Employees_country_; set => Employees_country_ = value; }

        string IFireFormRecipient.PhoneNumber { get => Employees_phone_; set => Employees_phone_ = value; }

        string IFireFormRecipient.Email { get => Employees_email_; set => Employees_email_ = value; }

        /// <summary>
        /// Turns an IFireFormPayer property name into the matching W_2C property name, e.g. "City"
        /// gives "Employers_city_". Any name not listed, including null, yields an empty string
        /// rather than an exception.
        /// </summary>
        private string PayerToField(string payerFieldName)
        {
            switch (payerFieldName)
            {
                case nameof(IFireFormPayer.TinNumber):
                    return nameof(Employers_FED_EIN_);
                case nameof(IFireFormPayer.Name):
                    return nameof(Employers_name_);
                case nameof(IFireFormPayer.StreetAddress):
                    return nameof(Employers_address1_);
                case nameof(IFireFormPayer.StreetAddress2):
                    return nameof(Employers_address2_);
                case nameof(IFireFormPayer.City):
                    return nameof(Employers_city_);
                case nameof(IFireFormPayer.State):
                    return nameof(Employers_state_);
                case nameof(IFireFormPayer.PostalCode):
                    return nameof(Employers_code_);
                case nameof(IFireFormPayer.Country):
                    return nameof(Employers_country_);
                case nameof(IFireFormPayer.PhoneNumber):
                    return nameof(Employers_phone_);
                case nameof(IFireFormPayer.Email):
                    return nameof(Employers_email_);
                default:
                    return "";
            }
        }
        /// <summary>
        /// Same mapping for recipient names, e.g. "MiddleName" gives "Initiat_". Because both
        /// interfaces use "TinNumber", the caller must pick the right mapper: here it gives
        /// "Employees_SSN_", but PayerToField gives "Employers_FED_EIN_".
        /// </summary>
        private string RecipientToField(string recipientFieldName)
        {
            switch (recipientFieldName)
            {
                case nameof(IFireFormRecipient.TinNumber):
                    return nameof(Employees_SSN_);
                case nameof(IFireFormRecipient.FirstName):
                    return nameof(Employees_first_);
                case nameof(IFireFormRecipient.MiddleName):
                    return nameof(Initiat_);
                case nameof(IFireFormRecipient.LastName):
                    return nameof(Employees_last_);
                case nameof(IFireFormRecipient.Suffix):
                    return nameof(Suff_);
                case nameof(IFireFormRecipient.StreetAddress1):
                    return nameof(Employees_address1_);
                case nameof(IFireFormRecipient.StreetAddress2):
                    return nameof(Employees_address2_);
                case nameof(IFireFormRecipient.City):
                    return nameof(Employees_city_);
                case nameof(IFireFormRecipient.State):
                    return nameof(Employees_state_);
                case nameof(IFireFormRecipient.PostalCode):
                    return nameof(Employees_code_);
                case nameof(IFireFormRecipient.Country):
                    return nameof(Employees_country_);
                case nameof(IFireFormRecipient.PhoneNumber):
                    return nameof(Employees_phone_);
                case nameof(IFireFormRecipient.Email):
                    return nameof(Employees_email_);
                default:
                    return "";
            }
        }
        #endregion

        public ValidationResult Validate()
        {
            // Clearing first keeps results from an earlier call from being reported again.
            _formErrors.Clear();

            // Registering a field name here is what lets the loop below tell whether an error on
            // that field should mark the payer group invalid.
            _payerFields.Add(nameof(Employers_FED_EIN_));
            _payerFields.Add(nameof(Employers_name_));
            // Every IsRequired result is stored, passing or not; only the failing ones are picked
            // out later by the IsValid filter.
            _formErrors.Add(Validators.IsRequired(Employers_address1_, nameof(Employers_address1_)));
            _payerFields.Add(nameof(Employers_address1_));
            _payerFields.Add(nameof(Employers_address2_));
            _payerFields.Add(nameof(Employers_city_));
            _payerFields.Add(nameof(Employers_state_));
            _payerFields.Add(nameof(Employers_code_));
            _payerFields.Add(nameof(Employers_country_));
            _payerFields.Add(nameof(Employers_phone_));
            _payerFields.Add(nameof(Employers_email_));

            _formErrors.Add(Validators.IsRequired(Employees_SSN_, nameof(Employees_SSN_)));
            _recipientFields.Add(nameof(Employees_SSN_));
            _recipientFields.Add(nameof(Employees_first_));
            _recipientFields.Add(nameof(Initiat_));
            _recipientFields.Add(nameof(Employees_last_));
            _recipientFields.Add(nameof(Suff_));
            _recipientFields.Add(nameof(Employees_address1_));
            _recipientFields.Add(nameof(Employees_address2_));
            _formErrors.Add(Validators.IsRequired(Employees_city_, nameof(Employees_city_)));
            _recipientFields.Add(nameof(Employees_city_));
            _recipientFields.Add(nameof(Employees_state_));
            _recipientFields.Add(nameof(Employees_code_));
            _formErrors.Add(Validators.IsRequired(Employees_country_, nameof(Employees_country_)));
            _recipientFields.Add(nameof(Employees_country_));
            _recipientFields.Add(nameof(Employees_phone_));
            _recipientFields.Add(nameof(Employees_email_));

            // This match always succeeds, since the explicit members above require the class to
            // implement the interface; it supplies the interface-typed reference that
            // PayerValidation takes.
            if (this is IFireFormPayer payer)
            {
                PayerValidation(payer);
            }
            if (this is IFireFormRecipient recipient)
            {
                RecipientValidation(recipient);
            }

            // Runs after the payer and recipient checks, so its results join the same _formErrors
            // list before grouping.
            FormValidation();

            // All three flags start true and are only ever switched to false by a failing group.
            bool isValid = true;
            bool isPayerValid = true;
            bool isRecipientValid = true;
            List<string> processedErrors = new List<string>();
            HashSet<string> distinctMessages = new HashSet<string>();

            // Keeps failing results only and groups them by Field, so a field with two failed
            // checks forms one group holding both results.
            var groupedValidators = _formErrors.Where(q => !q.IsValid).
                GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });

            foreach (var errorGroup in groupedValidators)
            {
                isValid = false;

                List<string> messages = new List<string>();
                // Distinct depends on ValidatorResult equality; the Contains check below also
                // drops a message text that appears twice for the same field.
                foreach (ValidatorResult validatorResult in errorGroup.validators.Distinct())
                {
                    if (!messages.Contains(validatorResult.Message))
                    {
                        messages.Add(validatorResult.Message);
                    }
                    //grouped distinct list of error messages
                    distinctMessages.Add(validatorResult.Message);
                }

                //all error messages for a field seperated by |
                string concatMessage = string.Join("|", messages);

                // A failing field found in neither list, such as one added only by FormValidation,
                // leaves both group flags unchanged but still clears isValid.
                if (this._payerFields.Contains(errorGroup.field))
                {
                    isPayerValid = false;
                }
                if (this._recipientFields.Contains(errorGroup.field))
                {
                    isRecipientValid = false;
                }

                // For example, failures "A" and "B" on Employees_city_ produce the entry
                // "Employees_city_":"A|B".
                processedErrors.Add($"\"{errorGroup.field}\":\"{concatMessage}\"");
            }
            // The flag entries are added only when false, so a missing key means that group
            // passed.
            if (!isPayerValid)
            {
                processedErrors.Add($"\"isPayerValid\":\"false\"");
            }
            if (!isRecipientValid)
            {
                processedErrors.Add($"\"isRecipientValid\":\"false\"");
            }
            // Joins every distinct message across all fields; with no failures this is empty and
            // the "form" key is left out.
            string formerrors = string.Join("|", distinctMessages);

            if (formerrors.Length > 0)
            {
                processedErrors.Add($"\"form\":\"{formerrors}\"");
            }
            // With no failures the result is "{  }", and isValid stays true.
            var errorsJson = "{ " + string.Join(", ", processedErrors) + " }";

            // The Id comes from elsewhere in this partial class and ties the result to this form
            // instance.
            return new ValidationResult(this.Id, isValid, errorsJson);
        }
    }
}
