/*
 * Holds the values of one 5498 return. String boxes are kept in private backing fields and passed
 * through Truncate with a fixed limit on every write and every read, while the flags, amounts,
 * dates, year and account type are plain properties. Two read-only properties rebuild the trustee
 * and participant city, state, ZIP and country lines through CityStateZipCountryFormatter on each
 * read. ToFieldData turns every value into a named FieldData entry, and turns the account type
 * enum into text through StripLeadingUnderscore. Validate clears the shared _formErrors list, runs
 * FormValidation, and folds any failed results into a ValidationResult keyed by Id.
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
    /// Data record for one 5498 return for 2021. The attributes register it by year and form type and link it to its database operations class.
    /// </summary>
    [FormYear(2021)]
    [FormType("5498")]
    [DataObject]
    [DataOperationClass(typeof(Form5498DatabaseOperations))]
    public class Form5498Data : IForm5498, IId, IFormValidation
    {
        /// <summary>
        /// No state filings are listed, so StateFilingList always returns an empty list.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];
        /// <summary>
        /// Builds a new List from the static array on each call, so callers can change their copy
        /// freely; with the empty array every call returns a list of count 0.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        // backing store fields
        private string _Late_Contrib_Code_;
        /// <summary>
        /// Each backing field is written only by its property's setter, so it holds null or a value
        /// already passed through that property's Truncate limit.
        /// </summary>
        private string _Repayment_Code_;
        private string _specified_asset_codes_;
        private string _TRUSTEES_name1_;
        private string _TRUSTEES_city_;
        private string _TRUSTEES_state_;
        private string _TRUSTEES_country_;
        private string _TRUSTEES_postal_code_;
        private string _TRUSTEES_telephone_number_;
        private string _TRUSTEES_TIN_;
        private string _PARTICIPANTS_TIN_;
        private string _PARTICIPANTS_name1_;
        private string _PARTICIPANTS_name2_;
        private string _PARTICIPANTS_address1_;
        private string _PARTICIPANTS_address2_;
        private string _PARTICIPANTS_city_;
        private string _PARTICIPANTS_state_;
        private string _PARTICIPANTS_country_;
        private string _PARTICIPANTS_ZIP_;
        private string _Account_number_;
        private string _TRUSTEES_email_;
        private string _PARTICIPANTS_email_;
        private string _PARTICIPANTS_phone_;
        private string _TRUSTEES_street_address2_;
        private string _TRUSTEES_street_address1_;

        // Database Id
        public long Id { get; set; }

        public bool? VOID_ { get; set; }

        public bool? CORRECTED_ { get; set; }

        /// <summary>
        /// A non-nullable enum, so a new record holds the member whose value is 0 until it is set;
        /// ToFieldData prints it through its member name.
        /// </summary>
        public e_5498Type_of_account_ Type_of_account_ { get; set; }

        /// <summary>
        /// Nullable, so an unset box stays null all the way into FieldDataBool instead of becoming
        /// false.
        /// </summary>
        public bool? RMD_for_2019_ { get; set; }

        /// <summary>
        /// The decimal amounts carry no range or sign check here; null stays null in the
        /// FieldDataDecimal entries.
        /// </summary>
        public decimal? IRA_contributions_ { get; set; }

        public decimal? Rollover_contributions_ { get; set; }

        public decimal? FMV_of_account_ { get; set; }

        public decimal? Life_insurance_cost_ { get; set; }

        public decimal? Roth_IRA_conversion_amt_ { get; set; }

        public decimal? Recharacterized_contrib_ { get; set; }

        public decimal? SEP_contributions_ { get; set; }

        public decimal? SIMPLE_contributions_ { get; set; }

        public decimal? RMD_amount_ { get; set; }

        public decimal? Roth_IRA_contributions_ { get; set; }

        /// <summary>
        /// The only date on this form; it is sent as a FieldDataDate, and null is passed through as
        /// is.
        /// </summary>
        public DateTime? RMD_date_ { get; set; }

        public decimal? Late_contrib_ { get; set; }

        public decimal? Repayments_ { get; set; }

        public decimal? FMV_specified_assets_ { get; set; }

        /// <summary>
        /// The only int property; ToFieldData sends it as a FieldDataInt, and nothing here
        /// restricts the year's range.
        /// </summary>
        public int? Late_Contrib_Year_ { get; set; }

        public string Late_Contrib_Code_
        {
            // The two code properties and specified_asset_codes_ all use limit 2; null skips
            // Truncate through the ?. operator.
            get { return _Late_Contrib_Code_?.Truncate(2); }
            set { _Late_Contrib_Code_ = value?.Truncate(2); }
        }

        public string Repayment_Code_
        {
            get { return _Repayment_Code_?.Truncate(2); }
            set { _Repayment_Code_ = value?.Truncate(2); }
        }

        public string specified_asset_codes_
        {
            get { return _specified_asset_codes_?.Truncate(2); }
            set { _specified_asset_codes_ = value?.Truncate(2); }
        }

        public string TRUSTEES_name1_
        {
            get { return _TRUSTEES_name1_?.Truncate(40); }
            set { _TRUSTEES_name1_ = value?.Truncate(40); }
        }

        public string TRUSTEES_city_
        {
            get { return _TRUSTEES_city_?.Truncate(40); }
            set { _TRUSTEES_city_ = value?.Truncate(40); }
        }

        public string TRUSTEES_state_
        {
            // Limit 23 for the state, the same as PARTICIPANTS_state_ and wider than the 2 used
            // for the country properties.
            get { return _TRUSTEES_state_?.Truncate(23); }
            set { _TRUSTEES_state_ = value?.Truncate(23); }
        }

        public string TRUSTEES_country_
        {
            get { return _TRUSTEES_country_?.Truncate(2); }
            set { _TRUSTEES_country_ = value?.Truncate(2); }
        }

        public string TRUSTEES_postal_code_
        {
            // The postal code uses limit 15 and is what the trustee formatter receives as its Zip.
            get { return _TRUSTEES_postal_code_?.Truncate(15); }
            set { _TRUSTEES_postal_code_ = value?.Truncate(15); }
        }

        public string TRUSTEES_telephone_number_
        {
            get { return _TRUSTEES_telephone_number_?.Truncate(15); }
            set { _TRUSTEES_telephone_number_ = value?.Truncate(15); }
        }

        public string TRUSTEES_TIN_
        {
            // Both TIN properties use limit 11 and keep the entered text; nothing here checks
            // digits or layout.
            get { return _TRUSTEES_TIN_?.Truncate(11); }
            set { _TRUSTEES_TIN_ = value?.Truncate(11); }
        }

        public string PARTICIPANTS_TIN_
        {
            get { return _PARTICIPANTS_TIN_?.Truncate(11); }
            set { _PARTICIPANTS_TIN_ = value?.Truncate(11); }
        }

        public string PARTICIPANTS_name1_
        {
            get { return _PARTICIPANTS_name1_?.Truncate(40); }
            set { _PARTICIPANTS_name1_ = value?.Truncate(40); }
        }

        public string PARTICIPANTS_name2_
        {
            get { return _PARTICIPANTS_name2_?.Truncate(40); }
            set { _PARTICIPANTS_name2_ = value?.Truncate(40); }
        }

        public string PARTICIPANTS_address1_
        {
            get { return _PARTICIPANTS_address1_?.Truncate(40); }
            set { _PARTICIPANTS_address1_ = value?.Truncate(40); }
        }

        public string PARTICIPANTS_address2_
        {
            get { return _PARTICIPANTS_address2_?.Truncate(40); }
            set { _PARTICIPANTS_address2_ = value?.Truncate(40); }
        }

        public string PARTICIPANTS_city_
        {
            get { return _PARTICIPANTS_city_?.Truncate(40); }
            set { _PARTICIPANTS_city_ = value?.Truncate(40); }
        }

        public string PARTICIPANTS_state_
        {
            get { return _PARTICIPANTS_state_?.Truncate(23); }
            set { _PARTICIPANTS_state_ = value?.Truncate(23); }
        }

        public string PARTICIPANTS_country_
        {
            get { return _PARTICIPANTS_country_?.Truncate(2); }
            set { _PARTICIPANTS_country_ = value?.Truncate(2); }
        }

        public string PARTICIPANTS_ZIP_
        {
            get { return _PARTICIPANTS_ZIP_?.Truncate(15); }
            set { _PARTICIPANTS_ZIP_ = value?.Truncate(15); }
        }

        public string Account_number_
        {
            get { return _Account_number_?.Truncate(20); }
            set { _Account_number_ = value?.Truncate(20); }
        }

        public string TRUSTEES_email_
        {
            // Both email properties use limit 250, far wider than the 40 used for names and
            // addresses.
            get { return _TRUSTEES_email_?.Truncate(250); }
            set { _TRUSTEES_email_ = value?.Truncate(250); }
        }

        public string PARTICIPANTS_email_
        {
            get { return _PARTICIPANTS_email_?.Truncate(250); }
            set { _PARTICIPANTS_email_ = value?.Truncate(250); }
        }

        public string PARTICIPANTS_phone_
        {
            // The participant phone uses limit 14, one less than the 15 of
            // TRUSTEES_telephone_number_.
            get { return _PARTICIPANTS_phone_?.Truncate(14); }
            set { _PARTICIPANTS_phone_ = value?.Truncate(14); }
        }

        public string TRUSTEES_street_address2_
        {
            // Street address 2 is declared before street address 1, and ToFieldData keeps that
            // order.
            get { return _TRUSTEES_street_address2_?.Truncate(40); }
            set { _TRUSTEES_street_address2_ = value?.Truncate(40); }
        }

        public string TRUSTEES_street_address1_
        {
            get { return _TRUSTEES_street_address1_?.Truncate(40); }
            set { _TRUSTEES_street_address1_ = value?.Truncate(40); }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string TRUSTEES_city_state_country_zip_
        {
            get
            {
                // A new formatter is built on each read from the getters, so each part has already
                // passed its Truncate limit, and later edits to the parts show in the next read.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = TRUSTEES_city_;
                formatter.State = TRUSTEES_state_;
                formatter.Zip = TRUSTEES_postal_code_;
                formatter.Country = TRUSTEES_country_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string PARTICIPANTS_city_state_country_zip_
        {
            get
            {
                // Same pattern for the participant, with PARTICIPANTS_ZIP_ as the Zip and
                // PARTICIPANTS_country_ as the Country.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = PARTICIPANTS_city_;
                formatter.State = PARTICIPANTS_state_;
                formatter.Zip = PARTICIPANTS_ZIP_;
                formatter.Country = PARTICIPANTS_country_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Shared by Validate and FormValidation: Validate clears it, calls FormValidation, then
        /// reads the ValidatorResult items left in it.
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
            // Has to sit between the Clear and the grouping, because the grouping reads exactly
            // what this call leaves in the list.
            FormValidation();

            var isValid = true;
            var fieldErrors = new List<string>();
            var formValidations = new HashSet<string>();
            // Only results with IsValid false are kept, grouped by Field in order of first
            // appearance; when none fail the loop is skipped and isValid stays true.
            var errorFields = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
            foreach (var errorField in errorFields)
            {
                isValid = false;
                var fieldErrorMessages = new List<string>();
                // Distinct uses ValidatorResult's own equality, so the Contains check is what
                // stops a repeated message: two results for "A" both saying "x" give "A":"x", not
                // "A":"x|x".
                foreach (var validator in errorField.validators.Distinct())
                {
                    if (!fieldErrorMessages.Contains(validator.Message))
                    {
                        fieldErrorMessages.Add(validator.Message);
                    }
                    // Every message also goes into the HashSet, once across all fields: "A" with
                    // "x" and "B" with "x" and "y" yield a form entry of "x|y".
                    formValidations.Add(validator.Message);
                }
                fieldErrors.Add($"\"{errorField.field}\":\"{string.Join("|", fieldErrorMessages)}\"");
            }

            var formErrorJoin = string.Join("|", formValidations);
            // The "form" entry is appended only when some message exists, so it always follows the
            // field entries.
            if (formErrorJoin.Length > 0)
            {
                fieldErrors.Add($"\"{"form"}\":\"{formErrorJoin}\"");
            }

            // The doubled braces produce literal braces: entries e1 and e2 give "{ e1, e2 }", and
            // an empty list gives "{  }".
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
            // Entries are added in a fixed order, one for each property plus the account type text
            // and the two combined address lines computed at this call.
            var fields = new List<FieldData>();
            fields.Add(new FieldDataBool() { Name = "VOID_#", Value = VOID_ });
            fields.Add(new FieldDataBool() { Name = "CORRECTED_#", Value = CORRECTED_ });
            // The NoSelection member becomes an empty string so the box stays blank; a member such as "_1" prints as "1".
            if (StripLeadingUnderscore(Type_of_account_.ToString()).Equals("NoSelection"))
            {
                // string.Equals(string) compares ordinally and is case-sensitive, so only the
                // exact member name NoSelection gives the blank entry.
                fields.Add(new FieldDataString() { Name = "Type_of_account_#", Value = "" });
            }
            else
            {
                // ToString gives the member name, or just the digits for a value with no member,
                // for example "7", which has no underscore and passes through unchanged.
                fields.Add(new FieldDataString() { Name = "Type_of_account_#", Value = StripLeadingUnderscore(Type_of_account_.ToString()) });
            }
            fields.Add(new FieldDataBool() { Name = "RMD_for_2019_#", Value = RMD_for_2019_ });
            fields.Add(new FieldDataDecimal() { Name = "IRA_contributions_#", Value = IRA_contributions_ });
            fields.Add(new FieldDataDecimal() { Name = "Rollover_contributions_#", Value = Rollover_contributions_ });
            fields.Add(new FieldDataDecimal() { Name = "FMV_of_account_#", Value = FMV_of_account_ });
            fields.Add(new FieldDataDecimal() { Name = "Life_insurance_cost_#", Value = Life_insurance_cost_ });
            fields.Add(new FieldDataDecimal() { Name = "Roth_IRA_conversion_amt_#", Value = Roth_IRA_conversion_amt_ });
            fields.Add(new FieldDataDecimal() { Name = "Recharacterized_contrib_#", Value = Recharacterized_contrib_ });
            fields.Add(new FieldDataDecimal() { Name = "SEP_contributions_#", Value = SEP_contributions_ });
            fields.Add(new FieldDataDecimal() { Name = "SIMPLE_contributions_#", Value = SIMPLE_contributions_ });
            fields.Add(new FieldDataDecimal() { Name = "RMD_amount_#", Value = RMD_amount_ });
            fields.Add(new FieldDataDecimal() { Name = "Roth_IRA_contributions_#", Value = Roth_IRA_contributions_ });
            fields.Add(new FieldDataDate() { Name = "RMD_date_#", Value = RMD_date_ });
            fields.Add(new FieldDataDecimal() { Name = "Late_contrib_#", Value = Late_contrib_ });
            fields.Add(new FieldDataDecimal() { Name = "Repayments_#", Value = Repayments_ });
            fields.Add(new FieldDataDecimal() { Name = "FMV_specified_assets_#", Value = FMV_specified_assets_ });
            // Late_Contrib_Year_ goes in as a FieldDataInt, so null stays null rather than
            // becoming 0.
            fields.Add(new FieldDataInt() { Name = "Late_Contrib_Year_#", Value = Late_Contrib_Year_ });
            fields.Add(new FieldDataString() { Name = "Late_Contrib_Code_#", Value = Late_Contrib_Code_ });
            fields.Add(new FieldDataString() { Name = "Repayment_Code_#", Value = Repayment_Code_ });
            fields.Add(new FieldDataString() { Name = "specified_asset_codes_#", Value = specified_asset_codes_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_name1_#", Value = TRUSTEES_name1_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_city_#", Value = TRUSTEES_city_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_state_#", Value = TRUSTEES_state_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_country_#", Value = TRUSTEES_country_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_postal_code_#", Value = TRUSTEES_postal_code_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_telephone_number_#", Value = TRUSTEES_telephone_number_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_TIN_#", Value = TRUSTEES_TIN_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_TIN_#", Value = PARTICIPANTS_TIN_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_name1_#", Value = PARTICIPANTS_name1_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_name2_#", Value = PARTICIPANTS_name2_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_address1_#", Value = PARTICIPANTS_address1_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_address2_#", Value = PARTICIPANTS_address2_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_city_#", Value = PARTICIPANTS_city_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_state_#", Value = PARTICIPANTS_state_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_country_#", Value = PARTICIPANTS_country_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_ZIP_#", Value = PARTICIPANTS_ZIP_ });
            fields.Add(new FieldDataString() { Name = "Account_number_#", Value = Account_number_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_email_#", Value = TRUSTEES_email_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_email_#", Value = PARTICIPANTS_email_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_phone_#", Value = PARTICIPANTS_phone_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_street_address2_#", Value = TRUSTEES_street_address2_ });
            fields.Add(new FieldDataString() { Name = "TRUSTEES_street_address1_#", Value = TRUSTEES_street_address1_ });
            // Reading the combined properties here runs the formatter again, so these entries
            // reflect the parts as they stand when ToFieldData is called.
            fields.Add(new FieldDataString() { Name = "TRUSTEES_city_state_country_zip_#", Value = TRUSTEES_city_state_country_zip_ });
            fields.Add(new FieldDataString() { Name = "PARTICIPANTS_city_state_country_zip_#", Value = PARTICIPANTS_city_state_country_zip_ });
            return fields;
        }

        /// <summary>
        /// Removes the underscore only when a digit follows it: "_1" gives "1", "_ab" stays as it is.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            // The length check comes first and && stops evaluation early, so "" and "_" are
            // returned unchanged instead of failing on value[1].
            if (value.Length >= 2 && value[0] == '_' && char.IsDigit(value[1]))
            {
                // Substring(1) drops only the first character: "_12" gives "12", and a second
                // underscore, as in "__1", fails the digit check and is kept.
                return value.Substring(1);
            }
            return value;
        }
    }
}
