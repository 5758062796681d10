/*
 * Holds the boxes of one 2021 1099-Q record and links it, through the DataOperationClass
 * attribute, to _1099_Q_DatabaseOperations. Text boxes are kept in private backing fields and cut
 * by Truncate on both set and get, so consumers only ever see limited text, and null stays null.
 * Two address properties are rebuilt on demand from the limited getters, and the
 * Distribution_from_ enum is turned into printable text by ToFieldData with
 * StripLeadingUnderscore. Validate clears the shared _formErrors list, lets FormValidation fill
 * it, then groups failures by field into a JSON-like string; ToFieldData works independently of
 * it.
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
    /// Data record for one 1099-Q return for 2021. The attributes register it by year and form type and link it to its database operations class.
    /// </summary>
    [FormYear(2021)]
    [FormType("1099-Q")]
    [DataObject]
    [DataOperationClass(typeof(_1099_Q_DatabaseOperations))]
    public class _1099_Q : I_1099_Q, IId, IFormValidation
    {
        /// <summary>
        /// No state filings are listed, so StateFilingList always returns an empty list.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];
        /// <summary>
        /// Gives the caller its own copy of the static empty array, so changes to the returned list
        /// never reach later calls.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        // backing store fields
        private string _calendar_year_;
        /// <summary>
        /// These fields hold text as set through the properties; each getter truncates again on
        /// read, so the limit holds even for a field assigned directly.
        /// </summary>
        private string _PAYERS_phone_;
        private string _Account_number_;
        private string _PAYERS_Name1_;
        private string _PAYERS_TRUSTEES_TIN_;
        private string _RECIPIENTS_TIN_;
        private string _RECIPIENTS_Name1_;
        private string _RECIPIENTS_Name2_;
        private string _RECIPIENTS_city_;
        private string _RECIPIENTS_state_;
        private string _RECIPIENTS_country_;
        private string _RECIPIENTS_ZIP_;
        private string _PAYERS_state_;
        private string _PAYERS_country_code_;
        private string _PAYERS_ZIP_code_;
        private string _PAYERS_telephone_number_;
        private string _PAYERS_Name2_;
        private string _PAYERS_city_;
        private string _PAYERS_address1_;
        private string _PAYERS_address2_;
        private string _RECIPIENTS_address1_;
        private string _RECIPIENTS_address2_;
        private string _Distribution_code_;
        private string _PAYERS_email_;
        private string _RECIPIENTS_email_;
        private string _RECIPIENTS_phone_;

        // Database Id
        public long Id { get; set; }

        /// <summary>
        /// Nullable, so a box never set (null) stays distinct from false when passed to
        /// FieldDataBool.
        /// </summary>
        public bool? VOID_ { get; set; }

        public string calendar_year_
        {
            // The calendar year keeps at most 2 under Truncate; the ?. returns null for a null
            // value instead of throwing.
            get { return _calendar_year_?.Truncate(2); }
            set { _calendar_year_ = value?.Truncate(2); }
        }

        public string PAYERS_phone_
        {
            // This payer phone and PAYERS_telephone_number_ both use a limit of 15.
            get { return _PAYERS_phone_?.Truncate(15); }
            set { _PAYERS_phone_ = value?.Truncate(15); }
        }

        public string Account_number_
        {
            // Account number limit is 20.
            get { return _Account_number_?.Truncate(20); }
            set { _Account_number_ = value?.Truncate(20); }
        }

        public string PAYERS_Name1_
        {
            get { return _PAYERS_Name1_?.Truncate(40); }
            set { _PAYERS_Name1_ = value?.Truncate(40); }
        }

        public string PAYERS_TRUSTEES_TIN_
        {
            // The payer or trustee TIN and the recipient TIN share a limit of 11.
            get { return _PAYERS_TRUSTEES_TIN_?.Truncate(11); }
            set { _PAYERS_TRUSTEES_TIN_ = value?.Truncate(11); }
        }

        public string RECIPIENTS_TIN_
        {
            get { return _RECIPIENTS_TIN_?.Truncate(11); }
            set { _RECIPIENTS_TIN_ = value?.Truncate(11); }
        }

        public string RECIPIENTS_Name1_
        {
            // Both recipient name lines and both payer name lines are limited to 40.
            get { return _RECIPIENTS_Name1_?.Truncate(40); }
            set { _RECIPIENTS_Name1_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_Name2_
        {
            get { return _RECIPIENTS_Name2_?.Truncate(40); }
            set { _RECIPIENTS_Name2_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_city_
        {
            get { return _RECIPIENTS_city_?.Truncate(40); }
            set { _RECIPIENTS_city_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_state_
        {
            // The recipient state keeps up to 23, while PAYERS_state_ is limited to 2.
            get { return _RECIPIENTS_state_?.Truncate(23); }
            set { _RECIPIENTS_state_ = value?.Truncate(23); }
        }

        public string RECIPIENTS_country_
        {
            get { return _RECIPIENTS_country_?.Truncate(2); }
            set { _RECIPIENTS_country_ = value?.Truncate(2); }
        }

        public string RECIPIENTS_ZIP_
        {
            get { return _RECIPIENTS_ZIP_?.Truncate(15); }
            set { _RECIPIENTS_ZIP_ = value?.Truncate(15); }
        }

        /// <summary>
        /// Money amounts are nullable decimals, so an empty box (null) differs from 0.
        /// </summary>
        public decimal? Gross_distribution_ { get; set; }

        public decimal? Earnings_ { get; set; }

        public decimal? Basis_ { get; set; }

        public bool? CORRECTED_ { get; set; }

        public bool? Trustee_trustee_ { get; set; }

        public bool? Designated_beneficiary_ { get; set; }

        /// <summary>
        /// A non-nullable enum, so it always holds a value; ToFieldData prints its member name, or
        /// a blank box for the NoSelection member.
        /// </summary>
        public e_1099_QDistribution_from_ Distribution_from_ { get; set; }

        public string PAYERS_state_
        {
            // Payer state and payer country code share a limit of 2.
            get { return _PAYERS_state_?.Truncate(2); }
            set { _PAYERS_state_ = value?.Truncate(2); }
        }

        public string PAYERS_country_code_
        {
            get { return _PAYERS_country_code_?.Truncate(2); }
            set { _PAYERS_country_code_ = value?.Truncate(2); }
        }

        public string PAYERS_ZIP_code_
        {
            // The payer ZIP code and RECIPIENTS_ZIP_ share a limit of 15.
            get { return _PAYERS_ZIP_code_?.Truncate(15); }
            set { _PAYERS_ZIP_code_ = value?.Truncate(15); }
        }

        public string PAYERS_telephone_number_
        {
            get { return _PAYERS_telephone_number_?.Truncate(15); }
            set { _PAYERS_telephone_number_ = value?.Truncate(15); }
        }

        public string PAYERS_Name2_
        {
            get { return _PAYERS_Name2_?.Truncate(40); }
            set { _PAYERS_Name2_ = value?.Truncate(40); }
        }

        public string PAYERS_city_
        {
            // The payer city and both payer address lines are limited to 40, like the matching
            // recipient lines.
            get { return _PAYERS_city_?.Truncate(40); }
            set { _PAYERS_city_ = value?.Truncate(40); }
        }

        public string PAYERS_address1_
        {
            get { return _PAYERS_address1_?.Truncate(40); }
            set { _PAYERS_address1_ = value?.Truncate(40); }
        }

        public string PAYERS_address2_
        {
            get { return _PAYERS_address2_?.Truncate(40); }
            set { _PAYERS_address2_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_address1_
        {
            get { return _RECIPIENTS_address1_?.Truncate(40); }
            set { _RECIPIENTS_address1_ = value?.Truncate(40); }
        }

        public string RECIPIENTS_address2_
        {
            get { return _RECIPIENTS_address2_?.Truncate(40); }
            set { _RECIPIENTS_address2_ = value?.Truncate(40); }
        }

        public decimal? Fair_market_value_ { get; set; }

        public string Distribution_code_
        {
            // The distribution code keeps at most 2 under Truncate.
            get { return _Distribution_code_?.Truncate(2); }
            set { _Distribution_code_ = value?.Truncate(2); }
        }

        public string PAYERS_email_
        {
            // Both e-mail properties take the largest limit, 250.
            get { return _PAYERS_email_?.Truncate(250); }
            set { _PAYERS_email_ = value?.Truncate(250); }
        }

        public string RECIPIENTS_email_
        {
            get { return _RECIPIENTS_email_?.Truncate(250); }
            set { _RECIPIENTS_email_ = value?.Truncate(250); }
        }

        public string RECIPIENTS_phone_
        {
            // The recipient phone limit is 14, one below the payer's 15.
            get { return _RECIPIENTS_phone_?.Truncate(14); }
            set { _RECIPIENTS_phone_ = value?.Truncate(14); }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string PAYERS_city_state_country_zip_
        {
            get
            {
                // A new formatter is built on each read, so the result is never cached and follows
                // any later change to the four source properties.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = PAYERS_city_;
                formatter.State = PAYERS_state_;
                // The payer's ZIP and country come from PAYERS_ZIP_code_ and PAYERS_country_code_,
                // already cut to 15 and 2 by their getters.
                formatter.Zip = PAYERS_ZIP_code_;
                formatter.Country = PAYERS_country_code_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string RECIPIENTS_city_state_country_zip_
        {
            get
            {
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = RECIPIENTS_city_;
                formatter.State = RECIPIENTS_state_;
                formatter.Zip = RECIPIENTS_ZIP_;
                formatter.Country = RECIPIENTS_country_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Shared instance state: FormValidation adds ValidatorResult entries and Validate reads
        /// them within the same call.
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
            // Must come after the Clear and before the grouping, which reads whatever this call
            // leaves in _formErrors.
            FormValidation();

            var isValid = true;
            var fieldErrors = new List<string>();
            var formValidations = new HashSet<string>();
            // Keeps only failed results and groups them by Field, so two failures on Basis_ form
            // one group with two validators.
            var errorFields = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
            foreach (var errorField in errorFields)
            {
                // A single failing field makes the whole record invalid.
                isValid = false;
                var fieldErrorMessages = new List<string>();
                // Distinct drops repeated ValidatorResult objects by their own equality; the
                // Contains check then drops repeated message text, so "m", "m", "n" become "m|n".
                foreach (var validator in errorField.validators.Distinct())
                {
                    if (!fieldErrorMessages.Contains(validator.Message))
                    {
                        fieldErrorMessages.Add(validator.Message);
                    }
                    // The HashSet collects each message once over all fields, so the form entry
                    // lists a shared message only once.
                    formValidations.Add(validator.Message);
                }
                // For example, Earnings_ with messages "a" and "b" yields "Earnings_":"a|b".
                fieldErrors.Add($"\"{errorField.field}\":\"{string.Join("|", fieldErrorMessages)}\"");
            }

            var formErrorJoin = string.Join("|", formValidations);
            // A "form" key appears only when at least one message was collected.
            if (formErrorJoin.Length > 0)
            {
                fieldErrors.Add($"\"{"form"}\":\"{formErrorJoin}\"");
            }

            // Doubled braces are literal, so one field entry plus the form entry give { "F":"a",
            // "form":"a" }, and no entries give "{  }"; the record's Id is returned with the flag
            // and text.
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
            // Entries are added in a fixed order, each named after its property plus "#", with
            // values taken through the truncating getters.
            var fields = new List<FieldData>();
            fields.Add(new FieldDataBool() { Name = "VOID_#", Value = VOID_ });
            fields.Add(new FieldDataString() { Name = "calendar_year_#", Value = calendar_year_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_phone_#", Value = PAYERS_phone_ });
            fields.Add(new FieldDataString() { Name = "Account_number_#", Value = Account_number_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_Name1_#", Value = PAYERS_Name1_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_TRUSTEES_TIN_#", Value = PAYERS_TRUSTEES_TIN_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_TIN_#", Value = RECIPIENTS_TIN_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_Name1_#", Value = RECIPIENTS_Name1_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_Name2_#", Value = RECIPIENTS_Name2_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_city_#", Value = RECIPIENTS_city_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_state_#", Value = RECIPIENTS_state_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_country_#", Value = RECIPIENTS_country_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_ZIP_#", Value = RECIPIENTS_ZIP_ });
            fields.Add(new FieldDataDecimal() { Name = "Gross_distribution_#", Value = Gross_distribution_ });
            fields.Add(new FieldDataDecimal() { Name = "Earnings_#", Value = Earnings_ });
            fields.Add(new FieldDataDecimal() { Name = "Basis_#", Value = Basis_ });
            fields.Add(new FieldDataBool() { Name = "CORRECTED_#", Value = CORRECTED_ });
            fields.Add(new FieldDataBool() { Name = "Trustee_trustee_#", Value = Trustee_trustee_ });
            fields.Add(new FieldDataBool() { Name = "Designated_beneficiary_#", Value = Designated_beneficiary_ });
            // The NoSelection member becomes an empty string so the box stays blank; a member such as "_1" prints as "1".
            if (StripLeadingUnderscore(Distribution_from_.ToString()).Equals("NoSelection"))
            {
                // An empty string, not null, is sent for the NoSelection member.
                fields.Add(new FieldDataString() { Name = "Distribution_from_#", Value = "" });
            }
            else
            {
                // ToString gives the member name, for example "_1", and StripLeadingUnderscore
                // turns that into "1"; a value that is not a defined member prints as its number,
                // which has no leading underscore and stays unchanged.
                fields.Add(new FieldDataString() { Name = "Distribution_from_#", Value = StripLeadingUnderscore(Distribution_from_.ToString()) });
            }
            fields.Add(new FieldDataString() { Name = "PAYERS_state_#", Value = PAYERS_state_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_country_code_#", Value = PAYERS_country_code_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_ZIP_code_#", Value = PAYERS_ZIP_code_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_telephone_number_#", Value = PAYERS_telephone_number_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_Name2_#", Value = PAYERS_Name2_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_city_#", Value = PAYERS_city_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_address1_#", Value = PAYERS_address1_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_address2_#", Value = PAYERS_address2_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_address1_#", Value = RECIPIENTS_address1_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_address2_#", Value = RECIPIENTS_address2_ });
            // The nullable decimal is passed on as is, null included.
            fields.Add(new FieldDataDecimal() { Name = "Fair_market_value_#", Value = Fair_market_value_ });
            fields.Add(new FieldDataString() { Name = "Distribution_code_#", Value = Distribution_code_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_email_#", Value = PAYERS_email_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_email_#", Value = RECIPIENTS_email_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_phone_#", Value = RECIPIENTS_phone_ });
            // Both combined address lines are computed at this point by their getters, after their
            // separate parts were already added.
            fields.Add(new FieldDataString() { Name = "PAYERS_city_state_country_zip_#", Value = PAYERS_city_state_country_zip_ });
            fields.Add(new FieldDataString() { Name = "RECIPIENTS_city_state_country_zip_#", Value = RECIPIENTS_city_state_country_zip_ });
            return fields;
        }

        /// <summary>
        /// Removes the underscore only when a digit follows it: "_1" gives "1", "_ab" stays as it is.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            // The length test guards the read of value[1], so an empty string or a lone "_" is
            // returned unchanged.
            if (value.Length >= 2 && value[0] == '_' && char.IsDigit(value[1]))
            {
                return value.Substring(1);
            }
            return value;
        }
    }
}
