/*
 * Holds the values of one 3922 return. String boxes are kept in private backing fields and passed
 * through Truncate with a fixed limit on every write and every read, while the flags, amounts and
 * dates are plain nullable properties. Two read-only properties rebuild a combined city, state,
 * ZIP and country line through CityStateZipCountryFormatter each time they are read. ToFieldData
 * turns every value, the combined lines included, into named FieldData entries. Validate clears
 * the shared _formErrors list, runs FormValidation to fill it, and folds any failed results into a
 * ValidationResult keyed by Id.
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
    /// Data record for one 3922 return for 2021. The attributes register it by year and form type and link it to its database operations class.
    /// </summary>
    [FormYear(2021)]
    [FormType("3922")]
    [DataObject]
    [DataOperationClass(typeof(_3922_DatabaseOperations))]
    public class Form3922 : IForm3922, IId, IFormValidation
    {
        /// <summary>
        /// No state filings are listed, so StateFilingList always returns an empty list.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];
        /// <summary>
        /// Copies the static array into a new List on each call, so a caller that adds to the
        /// result changes neither the array nor the lists other callers got; with the empty array
        /// the count is 0.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        // backing store fields
        private string _CORPORATIONS_phone_;
        /// <summary>
        /// Each backing field is assigned only through its own property's setter, so it holds
        /// either null or a value that has already passed through that property's Truncate limit.
        /// </summary>
        private string _EMPLOYEES_Name1_;
        private string _EMPLOYEES_Name2_;
        private string _No_shares_transferred_;
        private string _EMPLOYEES_state_;
        private string _EMPLOYEES_city_;
        private string _EMPLOYEES_country_;
        private string _EMPLOYEES_ZIP_;
        private string _Account_number_;
        private string _CORPORATIONS_name1_;
        private string _CORPORATIONS_city_;
        private string _CORPORATIONS_state_;
        private string _CORPORATIONS_country_code_;
        private string _CORPORATIONS_ZIP_code_;
        private string _CORPORATIONS_telephone_number_;
        private string _CORPORATIONS_TIN_;
        private string _EMPLOYEES_TIN_;
        private string _CORPORATIONS_address1_;
        private string _CORPORATIONS_address2_;
        private string _EMPLOYEES_address_;
        private string _CORPORATIONS_email_;
        private string _EMPLOYEES_email_;
        private string _EMPLOYEES_phone_;

        // Database Id
        public long Id { get; set; }

        /// <summary>
        /// VOID_ and CORRECTED_ are nullable, so an unset flag stays null and reaches FieldDataBool
        /// as null rather than as false.
        /// </summary>
        public bool? VOID_ { get; set; }

        public string CORPORATIONS_phone_
        {
            // Getter and setter both call Truncate(15); the ?. operator skips the call for null,
            // so a null phone stays null and never reaches Truncate.
            get { return _CORPORATIONS_phone_?.Truncate(15); }
            set { _CORPORATIONS_phone_ = value?.Truncate(15); }
        }

        public bool? CORRECTED_ { get; set; }

        public string EMPLOYEES_Name1_
        {
            get { return _EMPLOYEES_Name1_?.Truncate(40); }
            set { _EMPLOYEES_Name1_ = value?.Truncate(40); }
        }

        public string EMPLOYEES_Name2_
        {
            get { return _EMPLOYEES_Name2_?.Truncate(40); }
            set { _EMPLOYEES_Name2_ = value?.Truncate(40); }
        }

        /// <summary>
        /// The share count is held as a string with limit 8, not as a number, so ToFieldData sends
        /// it as a FieldDataString, unlike the decimal amounts.
        /// </summary>
        public string No_shares_transferred_
        {
            get { return _No_shares_transferred_?.Truncate(8); }
            set { _No_shares_transferred_ = value?.Truncate(8); }
        }

        public string EMPLOYEES_state_
        {
            // The limit here is 23, while CORPORATIONS_state_ uses 2; the two state boxes keep
            // different lengths.
            get { return _EMPLOYEES_state_?.Truncate(23); }
            set { _EMPLOYEES_state_ = value?.Truncate(23); }
        }

        public string EMPLOYEES_city_
        {
            get { return _EMPLOYEES_city_?.Truncate(40); }
            set { _EMPLOYEES_city_ = value?.Truncate(40); }
        }

        public string EMPLOYEES_country_
        {
            // Country uses limit 2, the same as CORPORATIONS_country_code_.
            get { return _EMPLOYEES_country_?.Truncate(2); }
            set { _EMPLOYEES_country_ = value?.Truncate(2); }
        }

        public string EMPLOYEES_ZIP_
        {
            get { return _EMPLOYEES_ZIP_?.Truncate(15); }
            set { _EMPLOYEES_ZIP_ = value?.Truncate(15); }
        }

        public string Account_number_
        {
            get { return _Account_number_?.Truncate(20); }
            set { _Account_number_ = value?.Truncate(20); }
        }

        /// <summary>
        /// Amounts and dates have no limit or check of their own; ToFieldData passes them as
        /// FieldDataDecimal and FieldDataDate entries, and null passes through unchanged.
        /// </summary>
        public decimal? FMV_PerShare_exercise_date_ { get; set; }

        public DateTime? Date_option_exercised_ { get; set; }

        public DateTime? Date_option_granted_ { get; set; }

        public string CORPORATIONS_name1_
        {
            get { return _CORPORATIONS_name1_?.Truncate(40); }
            set { _CORPORATIONS_name1_ = value?.Truncate(40); }
        }

        public string CORPORATIONS_city_
        {
            get { return _CORPORATIONS_city_?.Truncate(40); }
            set { _CORPORATIONS_city_ = value?.Truncate(40); }
        }

        public string CORPORATIONS_state_
        {
            get { return _CORPORATIONS_state_?.Truncate(2); }
            set { _CORPORATIONS_state_ = value?.Truncate(2); }
        }

        public string CORPORATIONS_country_code_
        {
            get { return _CORPORATIONS_country_code_?.Truncate(2); }
            set { _CORPORATIONS_country_code_ = value?.Truncate(2); }
        }

        public string CORPORATIONS_ZIP_code_
        {
            get { return _CORPORATIONS_ZIP_code_?.Truncate(15); }
            set { _CORPORATIONS_ZIP_code_ = value?.Truncate(15); }
        }

        public string CORPORATIONS_telephone_number_
        {
            get { return _CORPORATIONS_telephone_number_?.Truncate(15); }
            set { _CORPORATIONS_telephone_number_ = value?.Truncate(15); }
        }

        /// <summary>
        /// Both TIN properties use limit 11 and keep the value as entered text; nothing here checks
        /// digits or format.
        /// </summary>
        public string CORPORATIONS_TIN_
        {
            get { return _CORPORATIONS_TIN_?.Truncate(11); }
            set { _CORPORATIONS_TIN_ = value?.Truncate(11); }
        }

        public string EMPLOYEES_TIN_
        {
            get { return _EMPLOYEES_TIN_?.Truncate(11); }
            set { _EMPLOYEES_TIN_ = value?.Truncate(11); }
        }

        public decimal? Exercise_price_paid_ { get; set; }

        public DateTime? Date_title_transferred_ { get; set; }

        public decimal? Exercise_price_PerShare_ { get; set; }

        public decimal? Exercise_price_option_ { get; set; }

        public string CORPORATIONS_address1_
        {
            get { return _CORPORATIONS_address1_?.Truncate(40); }
            set { _CORPORATIONS_address1_ = value?.Truncate(40); }
        }

        public string CORPORATIONS_address2_
        {
            get { return _CORPORATIONS_address2_?.Truncate(40); }
            set { _CORPORATIONS_address2_ = value?.Truncate(40); }
        }

        public string EMPLOYEES_address_
        {
            get { return _EMPLOYEES_address_?.Truncate(40); }
            set { _EMPLOYEES_address_ = value?.Truncate(40); }
        }

        /// <summary>
        /// The email limit of 250 is far wider than the 40 used for names and addresses.
        /// </summary>
        public string CORPORATIONS_email_
        {
            get { return _CORPORATIONS_email_?.Truncate(250); }
            set { _CORPORATIONS_email_ = value?.Truncate(250); }
        }

        public string EMPLOYEES_email_
        {
            get { return _EMPLOYEES_email_?.Truncate(250); }
            set { _EMPLOYEES_email_ = value?.Truncate(250); }
        }

        public string EMPLOYEES_phone_
        {
            // The employee phone uses limit 14, one less than the 15 of CORPORATIONS_phone_ and
            // CORPORATIONS_telephone_number_.
            get { return _EMPLOYEES_phone_?.Truncate(14); }
            set { _EMPLOYEES_phone_ = value?.Truncate(14); }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string CORPORATIONS_city_state_country_zip_
        {
            get
            {
                // A new formatter is built on each read and fed the property getters, so every
                // part has already passed Truncate, and a later change to any part shows in the
                // next read.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = CORPORATIONS_city_;
                formatter.State = CORPORATIONS_state_;
                formatter.Zip = CORPORATIONS_ZIP_code_;
                formatter.Country = CORPORATIONS_country_code_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string EMPLOYEES_city_state_country_zip_
        {
            get
            {
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = EMPLOYEES_city_;
                formatter.State = EMPLOYEES_state_;
                formatter.Zip = EMPLOYEES_ZIP_;
                formatter.Country = EMPLOYEES_country_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Shared between Validate and FormValidation: Validate clears it, calls FormValidation,
        /// then reads whatever ValidatorResult items the list holds.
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
            // Must run after the Clear and before the grouping below, because the grouping reads
            // the list exactly as FormValidation leaves it.
            FormValidation();

            var isValid = true;
            var fieldErrors = new List<string>();
            var formValidations = new HashSet<string>();
            // Keeps only failed results (IsValid false) and groups them by Field in order of first
            // appearance; with no failures the loop never runs and isValid stays true.
            var errorFields = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
            foreach (var errorField in errorFields)
            {
                isValid = false;
                var fieldErrorMessages = new List<string>();
                // Distinct depends on ValidatorResult's own equality, so the Contains check is
                // what keeps each message once per field: two results for field "A" that both say
                // "x" give "A":"x", not "A":"x|x".
                foreach (var validator in errorField.validators.Distinct())
                {
                    if (!fieldErrorMessages.Contains(validator.Message))
                    {
                        fieldErrorMessages.Add(validator.Message);
                    }
                    // The HashSet gathers each message once across all fields: field "A" with "x"
                    // and field "B" with "x" and "y" give a form entry of "x|y".
                    formValidations.Add(validator.Message);
                }
                fieldErrors.Add($"\"{errorField.field}\":\"{string.Join("|", fieldErrorMessages)}\"");
            }

            var formErrorJoin = string.Join("|", formValidations);
            // The "form" entry is added only when at least one message exists, and it always comes
            // after every field entry.
            if (formErrorJoin.Length > 0)
            {
                fieldErrors.Add($"\"{"form"}\":\"{formErrorJoin}\"");
            }

            // The doubled braces in the interpolated string become literal braces: entries e1 and
            // e2 give "{ e1, e2 }", and no entries give "{  }".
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
            // Entries are added in a fixed order, one for each property, with the two combined
            // address lines computed at this call from the current values.
            var fields = new List<FieldData>();
            fields.Add(new FieldDataBool() { Name = "VOID_#", Value = VOID_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_phone_#", Value = CORPORATIONS_phone_ });
            fields.Add(new FieldDataBool() { Name = "CORRECTED_#", Value = CORRECTED_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_Name1_#", Value = EMPLOYEES_Name1_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_Name2_#", Value = EMPLOYEES_Name2_ });
            fields.Add(new FieldDataString() { Name = "No_shares_transferred_#", Value = No_shares_transferred_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_state_#", Value = EMPLOYEES_state_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_city_#", Value = EMPLOYEES_city_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_country_#", Value = EMPLOYEES_country_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_ZIP_#", Value = EMPLOYEES_ZIP_ });
            fields.Add(new FieldDataString() { Name = "Account_number_#", Value = Account_number_ });
            fields.Add(new FieldDataDecimal() { Name = "FMV_PerShare_exercise_date_#", Value = FMV_PerShare_exercise_date_ });
            fields.Add(new FieldDataDate() { Name = "Date_option_exercised_#", Value = Date_option_exercised_ });
            fields.Add(new FieldDataDate() { Name = "Date_option_granted_#", Value = Date_option_granted_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_name1_#", Value = CORPORATIONS_name1_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_city_#", Value = CORPORATIONS_city_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_state_#", Value = CORPORATIONS_state_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_country_code_#", Value = CORPORATIONS_country_code_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_ZIP_code_#", Value = CORPORATIONS_ZIP_code_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_telephone_number_#", Value = CORPORATIONS_telephone_number_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_TIN_#", Value = CORPORATIONS_TIN_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_TIN_#", Value = EMPLOYEES_TIN_ });
            fields.Add(new FieldDataDecimal() { Name = "Exercise_price_paid_#", Value = Exercise_price_paid_ });
            fields.Add(new FieldDataDate() { Name = "Date_title_transferred_#", Value = Date_title_transferred_ });
            fields.Add(new FieldDataDecimal() { Name = "Exercise_price_PerShare_#", Value = Exercise_price_PerShare_ });
            fields.Add(new FieldDataDecimal() { Name = "Exercise_price_option_#", Value = Exercise_price_option_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_address1_#", Value = CORPORATIONS_address1_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_address2_#", Value = CORPORATIONS_address2_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_address_#", Value = EMPLOYEES_address_ });
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_email_#", Value = CORPORATIONS_email_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_email_#", Value = EMPLOYEES_email_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_phone_#", Value = EMPLOYEES_phone_ });
            // Reading the combined properties here runs the formatter again, so the entry reflects
            // the parts as they are when ToFieldData is called.
            fields.Add(new FieldDataString() { Name = "CORPORATIONS_city_state_country_zip_#", Value = CORPORATIONS_city_state_country_zip_ });
            fields.Add(new FieldDataString() { Name = "EMPLOYEES_city_state_country_zip_#", Value = EMPLOYEES_city_state_country_zip_ });
            return fields;
        }

        /// <summary>
        /// Removes the underscore only when a digit follows it: "_1" gives "1", "_ab" stays as it is.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            if (value.Length >= 2 && value[0] == '_' && char.IsDigit(value[1]))
            {
                return value.Substring(1);
            }
            return value;
        }
    }
}
