/*
 * Holds one 1099-A record: the void and corrected flags, lender and borrower contact fields, the
 * account number, the acquisition date, two amounts, the liability flag and a property
 * description. Each string property limits its length with Truncate on both set and get. Two
 * read-only properties build a combined city, state, ZIP and country line through
 * CityStateZipCountryFormatter. Validate clears the error list, lets FormValidation fill it, and
 * folds any failed results into a JSON-like message. ToFieldData turns every property, including
 * the two combined lines, into typed FieldData entries named for the printable template.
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
    /// Data record for one 1099-A return for 2021. The attributes register it by year and form type.
    /// </summary>
    [FormYear(2021)]
    [FormType("1099-A")]
    [DataObject]
    public class _1099_A : I_1099_A, IId, IFormValidation
    {
        /// <summary>
        /// No state filings are listed, so StateFilingList always returns an empty list.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];
        /// <summary>
        /// A new list is built on each call, so a caller that adds to the result leaves the shared
        /// static array untouched.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        // backing store fields
        private string _LENDERS_name1_;
        private string _LENDERS_name2_;
        private string _LENDERS_street_address1_;
        private string _LENDERS_street_address2_;
        private string _LENDERS_city_;
        private string _LENDERS_state_;
        private string _LENDERS_country_;
        private string _LENDERS_postal_code_;
        private string _LENDERS_telephone_number_;
        private string _LENDERS_email_;
        private string _LENDERS_TIN_;
        private string _BORROWERS_TIN_;
        private string _BORROWERS_name1_;
        private string _BORROWERS_name2_;
        private string _BORROWERS_address1_;
        private string _BORROWERS_address2_;
        private string _BORROWERS_city_;
        private string _BORROWERS_state_;
        private string _BORROWERS_country_;
        private string _BORROWERS_ZIP_;
        private string _BORROWERS_email_;
        private string _BORROWERS_phone_;
        private string _Account_number_;
        private string _Description_property_;

        // Database Id
        public long Id { get; set; }

        /// <summary>
        /// The nullable flags keep null apart from false, and ToFieldData passes that null on
        /// unchanged.
        /// </summary>
        public bool? VOID_ { get; set; }

        public bool? CORRECTED_ { get; set; }

        /// <summary>
        /// The same pattern holds for each string property below: the setter stores the shortened
        /// value and the getter shortens it again, and the ?. operator leaves null as null without
        /// calling Truncate. The limits are 40 for names, addresses and cities, 15 for postal codes
        /// and the lender phone, 250 for emails, 11 for TINs and 2 for the lender state and
        /// country.
        /// </summary>
        public string LENDERS_name1_
        {
            get { return _LENDERS_name1_?.Truncate(40); }
            set { _LENDERS_name1_ = value?.Truncate(40); }
        }

        public string LENDERS_name2_
        {
            get { return _LENDERS_name2_?.Truncate(40); }
            set { _LENDERS_name2_ = value?.Truncate(40); }
        }

        public string LENDERS_street_address1_
        {
            get { return _LENDERS_street_address1_?.Truncate(40); }
            set { _LENDERS_street_address1_ = value?.Truncate(40); }
        }

        public string LENDERS_street_address2_
        {
            get { return _LENDERS_street_address2_?.Truncate(40); }
            set { _LENDERS_street_address2_ = value?.Truncate(40); }
        }

        public string LENDERS_city_
        {
            get { return _LENDERS_city_?.Truncate(40); }
            set { _LENDERS_city_ = value?.Truncate(40); }
        }

        public string LENDERS_state_
        {
            get { return _LENDERS_state_?.Truncate(2); }
            set { _LENDERS_state_ = value?.Truncate(2); }
        }

        public string LENDERS_country_
        {
            get { return _LENDERS_country_?.Truncate(2); }
            set { _LENDERS_country_ = value?.Truncate(2); }
        }

        public string LENDERS_postal_code_
        {
            get { return _LENDERS_postal_code_?.Truncate(15); }
            set { _LENDERS_postal_code_ = value?.Truncate(15); }
        }

        public string LENDERS_telephone_number_
        {
            get { return _LENDERS_telephone_number_?.Truncate(15); }
            set { _LENDERS_telephone_number_ = value?.Truncate(15); }
        }

        public string LENDERS_email_
        {
            get { return _LENDERS_email_?.Truncate(250); }
            set { _LENDERS_email_ = value?.Truncate(250); }
        }

        public string LENDERS_TIN_
        {
            get { return _LENDERS_TIN_?.Truncate(11); }
            set { _LENDERS_TIN_ = value?.Truncate(11); }
        }

        public string BORROWERS_TIN_
        {
            get { return _BORROWERS_TIN_?.Truncate(11); }
            set { _BORROWERS_TIN_ = value?.Truncate(11); }
        }

        public string BORROWERS_name1_
        {
            get { return _BORROWERS_name1_?.Truncate(40); }
            set { _BORROWERS_name1_ = value?.Truncate(40); }
        }

        public string BORROWERS_name2_
        {
            get { return _BORROWERS_name2_?.Truncate(40); }
            set { _BORROWERS_name2_ = value?.Truncate(40); }
        }

        public string BORROWERS_address1_
        {
            get { return _BORROWERS_address1_?.Truncate(40); }
            set { _BORROWERS_address1_ = value?.Truncate(40); }
        }

        public string BORROWERS_address2_
        {
            get { return _BORROWERS_address2_?.Truncate(40); }
            set { _BORROWERS_address2_ = value?.Truncate(40); }
        }

        public string BORROWERS_city_
        {
            get { return _BORROWERS_city_?.Truncate(40); }
            set { _BORROWERS_city_ = value?.Truncate(40); }
        }

        /// <summary>
        /// The borrower state accepts up to 23 characters, unlike LENDERS_state_, which is cut to
        /// 2.
        /// </summary>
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

        public string BORROWERS_email_
        {
            get { return _BORROWERS_email_?.Truncate(250); }
            set { _BORROWERS_email_ = value?.Truncate(250); }
        }

        /// <summary>
        /// The borrower phone is cut to 14 characters, one fewer than the lender telephone number.
        /// </summary>
        public string BORROWERS_phone_
        {
            get { return _BORROWERS_phone_?.Truncate(14); }
            set { _BORROWERS_phone_ = value?.Truncate(14); }
        }

        public string Account_number_
        {
            get { return _Account_number_?.Truncate(20); }
            set { _Account_number_ = value?.Truncate(20); }
        }

        /// <summary>
        /// The date and amount properties are stored as given, with no length or range limit.
        /// </summary>
        public DateTime? Date_lenders_acquisition_ { get; set; }

        public decimal? Balance_principal_outstanding_ { get; set; }

        public decimal? Fair_market_value_ { get; set; }

        public bool? Borrower_personally_liable_ { get; set; }

        public string Description_property_
        {
            get { return _Description_property_?.Truncate(80); }
            set { _Description_property_ = value?.Truncate(80); }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string LENDERS_city_state_country_zip_
        {
            get
            {
                // A new formatter is made on every read, and it is given the getter values, so the
                // inputs are already shortened to 40, 2, 15 and 2 characters.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = LENDERS_city_;
                formatter.State = LENDERS_state_;
                formatter.Zip = LENDERS_postal_code_;
                formatter.Country = LENDERS_country_;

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
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = BORROWERS_city_;
                formatter.State = BORROWERS_state_;
                formatter.Zip = BORROWERS_ZIP_;
                formatter.Country = BORROWERS_country_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// The list belongs to this instance. It is filled only during Validate and is read there
        /// right after FormValidation runs.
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
            FormValidation();

            var isValid = true;
            var fieldErrors = new List<string>();
            var formValidations = new HashSet<string>();
            // Only failed results are kept, and they are grouped by Field name. For example, three
            // failures on fields A, A and B give two groups, A with two results and B with one.
            var errorFields = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
            foreach (var errorField in errorFields)
            {
                isValid = false;
                var fieldErrorMessages = new List<string>();
                // Distinct removes results that compare equal. The Contains check also stops the
                // same message text from appearing twice when two different results carry the same
                // message.
                foreach (var validator in errorField.validators.Distinct())
                {
                    if (!fieldErrorMessages.Contains(validator.Message))
                    {
                        fieldErrorMessages.Add(validator.Message);
                    }
                    // The set collects every message from every field once, so a message shared by
                    // several fields shows up once under "form".
                    formValidations.Add(validator.Message);
                }
                // Messages for one field are joined with "|". Fields A with "m1" and "m2" and B
                // with "m1" give "A":"m1|m2" and "B":"m1".
                fieldErrors.Add($"\"{errorField.field}\":\"{string.Join("|", fieldErrorMessages)}\"");
            }

            var formErrorJoin = string.Join("|", formValidations);
            // The "form" entry is added only when at least one failed result exists. Continuing
            // the example, it adds "form":"m1|m2".
            if (formErrorJoin.Length > 0)
            {
                fieldErrors.Add($"\"{"form"}\":\"{formErrorJoin}\"");
            }

            // The doubled braces in the interpolated string produce literal braces. Id is passed
            // so the caller can tie the result to its record, and the example ends as {
            // "A":"m1|m2", "B":"m1", "form":"m1|m2" }.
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
            // Entries follow the property order. Each value is read through its getter, so strings
            // arrive already shortened.
            var fields = new List<FieldData>();
            fields.Add(new FieldDataBool() { Name = "VOID_#", Value = VOID_ });
            fields.Add(new FieldDataBool() { Name = "CORRECTED_#", Value = CORRECTED_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_name1_#", Value = LENDERS_name1_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_name2_#", Value = LENDERS_name2_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_street_address1_#", Value = LENDERS_street_address1_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_street_address2_#", Value = LENDERS_street_address2_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_city_#", Value = LENDERS_city_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_state_#", Value = LENDERS_state_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_country_#", Value = LENDERS_country_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_postal_code_#", Value = LENDERS_postal_code_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_telephone_number_#", Value = LENDERS_telephone_number_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_email_#", Value = LENDERS_email_ });
            fields.Add(new FieldDataString() { Name = "LENDERS_TIN_#", Value = LENDERS_TIN_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_TIN_#", Value = BORROWERS_TIN_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_name1_#", Value = BORROWERS_name1_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_name2_#", Value = BORROWERS_name2_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_address1_#", Value = BORROWERS_address1_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_address2_#", Value = BORROWERS_address2_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_city_#", Value = BORROWERS_city_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_state_#", Value = BORROWERS_state_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_country_#", Value = BORROWERS_country_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_ZIP_#", Value = BORROWERS_ZIP_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_email_#", Value = BORROWERS_email_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_phone_#", Value = BORROWERS_phone_ });
            fields.Add(new FieldDataString() { Name = "Account_number_#", Value = Account_number_ });
            // The FieldData subclass is chosen by property type: FieldDataDate for the nullable
            // date, FieldDataDecimal for amounts, FieldDataBool for flags and FieldDataString for
            // text.
            fields.Add(new FieldDataDate() { Name = "Date_lenders_acquisition_#", Value = Date_lenders_acquisition_ });
            fields.Add(new FieldDataDecimal() { Name = "Balance_principal_outstanding_#", Value = Balance_principal_outstanding_ });
            fields.Add(new FieldDataDecimal() { Name = "Fair_market_value_#", Value = Fair_market_value_ });
            fields.Add(new FieldDataBool() { Name = "Borrower_personally_liable_#", Value = Borrower_personally_liable_ });
            fields.Add(new FieldDataString() { Name = "Description_property_#", Value = Description_property_ });
            // The combined lines are computed at this moment from the current lender and borrower
            // fields, so they match the separate fields added above.
            fields.Add(new FieldDataString() { Name = "LENDERS_city_state_country_zip_#", Value = LENDERS_city_state_country_zip_ });
            fields.Add(new FieldDataString() { Name = "BORROWERS_city_state_country_zip_#", Value = BORROWERS_city_state_country_zip_ });
            return fields;
        }

        /// <summary>
        /// Removes the underscore only when a digit follows it: "_1" gives "1", "_ab" stays as it is.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            // The length test comes first, so value[1] is read only when it exists. "_" and "" are
            // returned unchanged, and "_2021" becomes "2021". A null value throws at the Length
            // read.
            if (value.Length >= 2 && value[0] == '_' && char.IsDigit(value[1]))
            {
                return value.Substring(1);
            }
            return value;
        }
    }
}
