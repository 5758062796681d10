/*
 * Holds one 2021 1098-E return for a recipient and a borrower, and turns it into named values for
 * output. Every text property passes through Truncate on both write and read. The two derived
 * city/state/country/ZIP lines are built from those truncated values. Validate follows the usual
 * clear, check, fold pattern, but because FormValidation adds nothing, every call reports the
 * record valid with "{  }". ToFieldData lists the flags, the text values, the interest amount and
 * the two derived lines in a fixed order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using FireFormValidations;
using LanviLor;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;

namespace RalriTo.Forms2021
{
    /// <summary>
    /// Data record for one 1098-E return for 2021. The attributes register it by year and form type and link it to its database operations class.
    /// </summary>
    [FormYear(2021)]
    [FormType("1098-E")]
    [DataObject]
    [DataOperationClass(typeof(_1098_E_DatabaseOperations))]
    public class _1098_E : I_1098_E, IId, IFormValidation
    {
        /// <summary>
        /// No state filings are listed, so StateFilingList always returns an empty list.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];
        /// <summary>
        /// Builds a new list from the shared empty array on every call, so changes a caller makes
        /// to the result never reach the static array.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        // backing store fields
        private string _RECIPIENTS_state_;
        /// <summary>
        /// Backing fields for the text properties; all access goes through the properties, which
        /// apply Truncate with the same length on write and read.
        /// </summary>
        private string _RECIPIENTS_Name1_;
        private string _RECIPIENTS_Name2_;
        private string _RECIPIENTS_address_1_;
        private string _RECIPIENTS_address_2_;
        private string _RECIPIENTS_city_;
        private string _RECIPIENTS_country_code_;
        private string _RECIPIENTS_ZIP_code_;
        private string _RECIPIENTS_telephone_number_;
        private string _RECIPIENTS_TIN_;
        private string _BORROWERS_TIN_;
        private string _BORROWERS_Name1_;
        private string _BORROWERS_Name2_;
        private string _BORROWERS_address_1_;
        private string _BORROWERS_address_2_;
        private string _BORROWERS_city_;
        private string _BORROWERS_state_;
        private string _BORROWERS_country_;
        private string _BORROWERS_ZIP_;
        private string _Account_number_;
        private string _RECIPIENTS_email_;
        private string _BORROWERS_email_;
        private string _BORROWERS_phone_;

        // Database Id
        public long Id { get; set; }

        /// <summary>
        /// Nullable flags for the VOID and CORRECTED boxes; null, true and false are all passed to
        /// ToFieldData as they are, and no rule checks them against each other.
        /// </summary>
        public bool? VOID_ { get; set; }

        public bool? CORRECTED_ { get; set; }

        /// <summary>
        /// State is capped at 23 characters and, unlike the W-3C record, is not upper-cased, so it
        /// is kept in the case it was entered.
        /// </summary>
        public string RECIPIENTS_state_
        {
            get { return _RECIPIENTS_state_?.Truncate(23); }
            set { _RECIPIENTS_state_ = value?.Truncate(23); }
        }

        public string RECIPIENTS_Name1_
        {
            get { return _RECIPIENTS_Name1_?.Truncate(40); }
            set { _RECIPIENTS_Name1_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_Name2_
        {
            get { return _RECIPIENTS_Name2_?.Truncate(40); }
            set { _RECIPIENTS_Name2_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_address_1_
        {
            get { return _RECIPIENTS_address_1_?.Truncate(40); }
            set { _RECIPIENTS_address_1_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_address_2_
        {
            get { return _RECIPIENTS_address_2_?.Truncate(40); }
            set { _RECIPIENTS_address_2_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_city_
        {
            get { return _RECIPIENTS_city_?.Truncate(40); }
            set { _RECIPIENTS_city_ = value?.Truncate(40); }
        }

        /// <summary>
        /// Only two characters are kept for the country, so a longer entry such as "USA" is passed
        /// through Truncate(2); the borrower's country uses the same limit.
        /// </summary>
        public string RECIPIENTS_country_code_
        {
            get { return _RECIPIENTS_country_code_?.Truncate(2); }
            set { _RECIPIENTS_country_code_ = value?.Truncate(2); }
        }

        /// <summary>
        /// ZIP and telephone share a 15-character limit, long enough for a ZIP+4 with its hyphen;
        /// nothing checks their format.
        /// </summary>
        public string RECIPIENTS_ZIP_code_
        {
            get { return _RECIPIENTS_ZIP_code_?.Truncate(15); }
            set { _RECIPIENTS_ZIP_code_ = value?.Truncate(15); }
        }

        public string RECIPIENTS_telephone_number_
        {
            get { return _RECIPIENTS_telephone_number_?.Truncate(15); }
            set { _RECIPIENTS_telephone_number_ = value?.Truncate(15); }
        }

        /// <summary>
        /// Both TINs are held as text limited to 11 characters, so any hyphens or leading zeros are
        /// kept as entered.
        /// </summary>
        public string RECIPIENTS_TIN_
        {
            get { return _RECIPIENTS_TIN_?.Truncate(11); }
            set { _RECIPIENTS_TIN_ = value?.Truncate(11); }
        }

        public string BORROWERS_TIN_
        {
            get { return _BORROWERS_TIN_?.Truncate(11); }
            set { _BORROWERS_TIN_ = value?.Truncate(11); }
        }

        public string BORROWERS_Name1_
        {
            get { return _BORROWERS_Name1_?.Truncate(40); }
            set { _BORROWERS_Name1_ = value?.Truncate(40); }
        }

        public string BORROWERS_Name2_
        {
            get { return _BORROWERS_Name2_?.Truncate(40); }
            set { _BORROWERS_Name2_ = value?.Truncate(40); }
        }

        public string BORROWERS_address_1_
        {
            get { return _BORROWERS_address_1_?.Truncate(40); }
            set { _BORROWERS_address_1_ = value?.Truncate(40); }
        }

        public string BORROWERS_address_2_
        {
            get { return _BORROWERS_address_2_?.Truncate(40); }
            set { _BORROWERS_address_2_ = value?.Truncate(40); }
        }

        public string BORROWERS_city_
        {
            get { return _BORROWERS_city_?.Truncate(40); }
            set { _BORROWERS_city_ = value?.Truncate(40); }
        }

        /// <summary>
        /// The single amount on this form; it is stored as any decimal, with no rounding or sign
        /// check.
        /// </summary>
        public decimal? Student_loan_interest_ { get; set; }

        public string BORROWERS_state_
        {
            get { return _BORROWERS_state_?.Truncate(23); }
            set { _BORROWERS_state_ = value?.Truncate(23); }
        }

        public string BORROWERS_country_
        {
            get { return _BORROWERS_country_?.Truncate(2); }
            set { _BORROWERS_country_ = value?.Truncate(2); }
        }

        public string BORROWERS_ZIP_
        {
            get { return _BORROWERS_ZIP_?.Truncate(15); }
            set { _BORROWERS_ZIP_ = value?.Truncate(15); }
        }

        /// <summary>
        /// A nullable flag; null stays separate from false when it is passed to ToFieldData.
        /// </summary>
        public bool? loan_origination_fees_ { get; set; }

        /// <summary>
        /// The account number is capped at 20 characters.
        /// </summary>
        public string Account_number_
        {
            get { return _Account_number_?.Truncate(20); }
            set { _Account_number_ = value?.Truncate(20); }
        }

        /// <summary>
        /// Both email addresses allow up to 250 characters, the longest limit on this record.
        /// </summary>
        public string RECIPIENTS_email_
        {
            get { return _RECIPIENTS_email_?.Truncate(250); }
            set { _RECIPIENTS_email_ = value?.Truncate(250); }
        }

        public string BORROWERS_email_
        {
            get { return _BORROWERS_email_?.Truncate(250); }
            set { _BORROWERS_email_ = value?.Truncate(250); }
        }

        public string BORROWERS_phone_
        {
            get { return _BORROWERS_phone_?.Truncate(15); }
            set { _BORROWERS_phone_ = value?.Truncate(15); }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string RECIPIENTS_city_state_country_zip_
        {
            get
            {
                // Takes city, state, ZIP and country from the getters, so each part has already
                // been truncated before the formatter joins them.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = RECIPIENTS_city_;
                formatter.State = RECIPIENTS_state_;
                formatter.Zip = RECIPIENTS_ZIP_code_;
                formatter.Country = RECIPIENTS_country_code_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string BORROWERS_city_state_country_zip_
        {
            get
            {
                // Built the same way as the recipient line, but from the borrower's four parts.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = BORROWERS_city_;
                formatter.State = BORROWERS_state_;
                formatter.Zip = BORROWERS_ZIP_;
                formatter.Country = BORROWERS_country_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Shared by Validate and FormValidation; Validate empties it at the start of each run
        /// before reading it.
        /// </summary>
        private List<ValidatorResult> _formErrors = new List<ValidatorResult>();

        /// <summary>
        /// Builds a JSON-like string of field errors, for example { "Field":"message", "form":"message" };
        /// a valid record gives "{  }" with isValid true.
        /// </summary>
        public ValidationResult Validate()
        {
            // Cleared first, so a second call does not report earlier errors again.
            _formErrors.Clear();
            // Adds nothing, so the list stays empty after the clear; the grouping below finds no
            // failures, and the result is always valid with "{  }".
            FormValidation();

            var isValid = true;
            var fieldErrors = new List<string>();
            var formValidations = new HashSet<string>();
            // Groups failing results by field, in the order each field first failed; each group
            // becomes one "field":"messages" entry.
            var errorFields = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
            foreach (var errorField in errorFields)
            {
                isValid = false;
                var fieldErrorMessages = new List<string>();
                // Repeated messages within a field are dropped by the Contains test, and the
                // HashSet keeps each message once across all fields for the "form" entry.
                foreach (var validator in errorField.validators.Distinct())
                {
                    if (!fieldErrorMessages.Contains(validator.Message))
                    {
                        fieldErrorMessages.Add(validator.Message);
                    }
                    formValidations.Add(validator.Message);
                }
                fieldErrors.Add($"\"{errorField.field}\":\"{string.Join("|", fieldErrorMessages)}\"");
            }

            var formErrorJoin = string.Join("|", formValidations);
            // Only adds a "form" key when some message exists; here that never happens, because
            // FormValidation records nothing.
            if (formErrorJoin.Length > 0)
            {
                fieldErrors.Add($"\"{"form"}\":\"{formErrorJoin}\"");
            }

            // The doubled braces produce literal braces, and the record's Id is carried into the
            // result so a caller can match it back to the record.
            return new ValidationResult(Id, isValid, $"{{ {string.Join(", ", fieldErrors)} }}");
        }

        /// <summary>
        /// The form's boxes carry no rule of their own.
        /// </summary>
        private void FormValidation()
        {
        }

        /// <summary>
        /// The "#" suffix on each name must match the field names in the printable form template.
        /// </summary>
        public List<FieldData> ToFieldData()
        {
            // Reads every value through its getter, so the list holds truncated text and the null
            // flags and amount exactly as stored.
            var fields = new List<FieldData>();
            fields.Add(new FieldDataBool() { Name = "VOID_#", Value = VOID_ });
            fields.Add(new FieldDataBool() { Name = "CORRECTED_#", Value = CORRECTED_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_state_#", Value = RECIPIENTS_state_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_Name1_#", Value = RECIPIENTS_Name1_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_Name2_#", Value = RECIPIENTS_Name2_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_address_1_#", Value = RECIPIENTS_address_1_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_address_2_#", Value = RECIPIENTS_address_2_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_city_#", Value = RECIPIENTS_city_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_country_code_#", Value = RECIPIENTS_country_code_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_ZIP_code_#", Value = RECIPIENTS_ZIP_code_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_telephone_number_#", Value = RECIPIENTS_telephone_number_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_TIN_#", Value = RECIPIENTS_TIN_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_TIN_#", Value = BORROWERS_TIN_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_Name1_#", Value = BORROWERS_Name1_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_Name2_#", Value = BORROWERS_Name2_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_address_1_#", Value = BORROWERS_address_1_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_address_2_#", Value = BORROWERS_address_2_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_city_#", Value = BORROWERS_city_ });
            fields.Add(new FieldDataDecimal() { Name = "Student_loan_interest_#", Value = Student_loan_interest_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_state_#", Value = BORROWERS_state_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_country_#", Value = BORROWERS_country_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_ZIP_#", Value = BORROWERS_ZIP_ });
            fields.Add(new FieldDataBool() { Name = "loan_origination_fees_#", Value = loan_origination_fees_ });
            fields.Add(new FieldDataString() { Name = "Account_number_#", Value = Account_number_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_email_#", Value = RECIPIENTS_email_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_email_#", Value = BORROWERS_email_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_phone_#", Value = BORROWERS_phone_ });
            // The two derived address lines are added last and are computed at this call from
            // their stored parts.
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_city_state_country_zip_#", Value = RECIPIENTS_city_state_country_zip_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_city_state_country_zip_#", Value = BORROWERS_city_state_country_zip_ });
            return fields;
        }

        /// <summary>
        /// Removes the underscore only when a digit follows it: "_1" gives "1", "_ab" stays as it is.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            // The length test comes first, so value[1] is never read when the string is shorter
            // than two characters; "" and "_" come back unchanged.
            if (value.Length >= 2 && value[0] == '_' && char.IsDigit(value[1]))
            {
                return value.Substring(1);
            }
            return value;
        }
    }
}
