/*
 * Holds one 2021 W-3C transmittal of corrected wage and tax statements, checks it, and flattens it
 * into named values. Every text property goes through Truncate on both write and read. Some text
 * properties are also upper-cased. Amounts, flags, the count and the date are stored exactly as
 * given. Validate clears the shared error list, then runs FormValidation, which adds failures
 * through ValidateTrue. It then folds those failures into one brace-wrapped string keyed by field.
 * ToFieldData reads every property, including the derived address line, into a list in a fixed
 * order, with each name ending in "#".
 */
using System;
using System.Collections.Generic;
using System.Linq;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using FireFormValidations;
using LanviLor;

namespace RalriTo.Forms2021
{
    /// <summary>
    /// Data record for one W-3C transmittal of corrected wage and tax statements for 2021.
    /// </summary>
    [FormYear(2021)]
    [FormType("W-3C")]
    [DataObject]
    public class W_3C : IW_3C, IId, IFormValidation
    {
        /// <summary>
        /// Backing fields for the text properties. Every write and every read of these goes through
        /// the matching property, so Truncate is applied with the same length both ways.
        /// </summary>
        private string _Tax_year_;
        private string _Form_corrected_;
        private string _Employers_name_;
        private string _Employers_address1_;
        private string _Employers_address2_;
        private string _Employers_city_;
        private string _Employers_state_;
        private string _Employers_code_;
        private string _Employers_country_;
        private string _Employers_phone_;
        private string _Employers_email_;
        private string _Kind_of_Payer_;
        private string _Kind_of_Employer_;
        private string _Employers_FED_EIN_;
        private string _Establishment_number_;
        private string _Employers_incorrect_FED_EIN_;
        private string _Employers_state_ID_;
        private string _Incorrect_establishment_number_;
        private string _Explain_decreases_;
        private string _Contact_person_;
        private string _Contact_phone_;
        private string _Contact_email_;
        private string _Contact_fax_;
        /// <summary>
        /// An empty array, so this record lists no state filings; being static and readonly, it is
        /// shared by every instance and never replaced.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];

        /// <summary>
        /// Returns a new list built from the static array on every call, so a caller that adds to
        /// or clears the result leaves the shared array and later calls unaffected.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        /// <summary>
        /// Shared by Validate, FormValidation and ValidateTrue: ValidateTrue appends to it, and
        /// Validate empties it before each run and then reads it back.
        /// </summary>
        private List<ValidatorResult> _formErrors = new List<ValidatorResult>();

        /// <summary>
        /// A new record starts with the year this class is tagged with.
        /// </summary>
        public W_3C()
        {
            // Assigned through the property rather than the field, so even the default year passes
            // through Truncate(4) like any caller-supplied value.
            Tax_year_ = "2021";
        }

        /// <summary>
        /// Database identifier; Validate copies it into the ValidationResult so a result can be
        /// matched to its record. An unsaved record reports the default 0.
        /// </summary>
        public long Id
        {
            get;
            set;
        }

        /// <summary>
        /// Four characters is enough for the year the constructor assigns; any longer input is
        /// passed through Truncate(4) on both write and read.
        /// </summary>
        public string Tax_year_ { get => _Tax_year_?.Truncate(4); set => _Tax_year_ = value?.Truncate(4); }

        public string Form_corrected_ { get => _Form_corrected_?.Truncate(25); set => _Form_corrected_ = value?.Truncate(25); }

        public string Employers_name_ { get => _Employers_name_?.Truncate(250); set => _Employers_name_ = value?.Truncate(250); }

        public string Employers_address1_ { get => _Employers_address1_?.Truncate(250); set => _Employers_address1_ = value?.Truncate(250); }

        public string Employers_address2_ { get => _Employers_address2_?.Truncate(250); set => _Employers_address2_ = value?.Truncate(250); }

        public string Employers_city_ { get => _Employers_city_?.Truncate(60); set => _Employers_city_ = value?.Truncate(60); }

        /// <summary>
        /// The ?. operator short-circuits the whole chain, so a null state stays null and ToUpper
        /// is never called on it; any other value is upper-cased after truncation.
        /// </summary>
        public string Employers_state_ { get => _Employers_state_?.Truncate(25).ToUpper(); set => _Employers_state_ = value?.Truncate(25).ToUpper(); }

        public string Employers_code_ { get => _Employers_code_?.Truncate(15); set => _Employers_code_ = value?.Truncate(15); }

        /// <summary>
        /// Upper-cased like the state, so "us" is stored and read back as "US"; null stays null for
        /// the same reason as the state.
        /// </summary>
        public string Employers_country_ { get => _Employers_country_?.Truncate(100).ToUpper(); set => _Employers_country_ = value?.Truncate(100).ToUpper(); }

        public string Employers_phone_ { get => _Employers_phone_?.Truncate(25); set => _Employers_phone_ = value?.Truncate(25); }

        public string Employers_email_ { get => _Employers_email_?.Truncate(250); set => _Employers_email_ = value?.Truncate(250); }

        /// <summary>
        /// Upper-cased on write and on read, so a lowercase code such as "r" reaches
        /// IsSupportedPayerKind in FormValidation as "R".
        /// </summary>
        public string Kind_of_Payer_ { get => _Kind_of_Payer_?.Truncate(25).ToUpper(); set => _Kind_of_Payer_ = value?.Truncate(25).ToUpper(); }

        /// <summary>
        /// Same handling as the payer kind: truncated to 25, upper-cased, null kept as null, then
        /// checked by the two employer-kind rules in FormValidation.
        /// </summary>
        public string Kind_of_Employer_ { get => _Kind_of_Employer_?.Truncate(25).ToUpper(); set => _Kind_of_Employer_ = value?.Truncate(25).ToUpper(); }

        /// <summary>
        /// Nullable, so "not answered" (null) stays distinct from false; ToFieldData passes the
        /// null through unchanged.
        /// </summary>
        public bool? Thirdparty_sick_pay_ { get; set; }

        /// <summary>
        /// No rule checks this count against anything else in the record.
        /// </summary>
        public int? Number_of_W2c_ { get; set; }

        /// <summary>
        /// The correct and incorrect identification numbers share the same 11-character limit; the
        /// code checks neither one's format.
        /// </summary>
        public string Employers_FED_EIN_ { get => _Employers_FED_EIN_?.Truncate(11); set => _Employers_FED_EIN_ = value?.Truncate(11); }

        public string Establishment_number_ { get => _Establishment_number_?.Truncate(15); set => _Establishment_number_ = value?.Truncate(15); }

        public string Employers_incorrect_FED_EIN_ { get => _Employers_incorrect_FED_EIN_?.Truncate(11); set => _Employers_incorrect_FED_EIN_ = value?.Truncate(11); }

        public string Employers_state_ID_ { get => _Employers_state_ID_?.Truncate(15); set => _Employers_state_ID_ = value?.Truncate(15); }

        public string Incorrect_establishment_number_ { get => _Incorrect_establishment_number_?.Truncate(15); set => _Incorrect_establishment_number_ = value?.Truncate(15); }

        /// <summary>
        /// Each amount comes as a _prev_/_corr_ pair; no rule here compares the two, requires
        /// either one, or rounds them, so any decimal, including a negative one, is kept as given.
        /// </summary>
        public decimal? Wages_tips_prev_ { get; set; }

        public decimal? Wages_tips_corr_ { get; set; }

        public decimal? Federal_tax_withheld_prev_ { get; set; }

        public decimal? Federal_tax_withheld_corr_ { get; set; }

        public decimal? Social_security_wages_prev_ { get; set; }

        public decimal? Social_security_wages_corr_ { get; set; }

        public decimal? Social_security_withheld_prev_ { get; set; }

        public decimal? Social_security_withheld_corr_ { get; set; }

        public decimal? Medicare_wages_prev_ { get; set; }

        public decimal? Medicare_wages_corr_ { get; set; }

        public decimal? Medicare_tax_withheld_prev_ { get; set; }

        public decimal? Medicare_tax_withheld_corr_ { get; set; }

        public decimal? Social_security_tips_prev_ { get; set; }

        public decimal? Social_security_tips_corr_ { get; set; }

        public decimal? Allocated_tips_prev_ { get; set; }

        public decimal? Allocated_tips_corr_ { get; set; }

        public decimal? Dependent_care_prev_ { get; set; }

        public decimal? Dependent_care_corr_ { get; set; }

        public decimal? Nonqualified_457_prev_ { get; set; }

        public decimal? Nonqualified_457_corr_ { get; set; }

        public decimal? Deferred_compensation_prev_ { get; set; }

        public decimal? Deferred_compensation_corr_ { get; set; }

        public decimal? Sick_pay_tax_withheld_prev_ { get; set; }

        public decimal? Sick_pay_tax_withheld_corr_ { get; set; }

        public decimal? State_wages_tips_prev_ { get; set; }

        public decimal? State_wages_tips_corr_ { get; set; }

        public decimal? State_income_tax_prev_ { get; set; }

        public decimal? State_income_tax_corr_ { get; set; }

        public decimal? Local_wages_tips_prev_ { get; set; }

        public decimal? Local_wages_tips_corr_ { get; set; }

        public decimal? Local_income_tax_prev_ { get; set; }

        public decimal? Local_income_tax_corr_ { get; set; }

        /// <summary>
        /// The one free-text explanation on the form, limited to 250 characters like the names and
        /// addresses.
        /// </summary>
        public string Explain_decreases_ { get => _Explain_decreases_?.Truncate(250); set => _Explain_decreases_ = value?.Truncate(250); }

        public bool? Adjustment_made_ { get; set; }

        /// <summary>
        /// Nullable date passed to ToFieldData as a FieldDataDate; nothing here checks it against
        /// the tax year.
        /// </summary>
        public DateTime? Date_return_filed_ { get; set; }

        public string Contact_person_ { get => _Contact_person_?.Truncate(250); set => _Contact_person_ = value?.Truncate(250); }

        public string Contact_phone_ { get => _Contact_phone_?.Truncate(25); set => _Contact_phone_ = value?.Truncate(25); }

        public string Contact_email_ { get => _Contact_email_?.Truncate(250); set => _Contact_email_ = value?.Truncate(250); }

        public string Contact_fax_ { get => _Contact_fax_?.Truncate(25); set => _Contact_fax_ = value?.Truncate(25); }

        /// <summary>
        /// Built fresh on each read from the city, state, code and country properties.
        /// </summary>
        public string Employers_City_State_Zip_
        {
            // Reads through the property getters, so the formatter receives already-truncated,
            // upper-cased state and country values. There is no setter, so this value can only be
            // changed through the four parts.
            get
            {
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = this.Employers_city_;
                formatter.State = this.Employers_state_;
                formatter.Zip = this.Employers_code_;
                formatter.Country = this.Employers_country_;
                return formatter.Format();
            }
        }

        /// <summary>
        /// Builds a JSON-like string of field errors, for example { "Kind_of_Payer_":"This field is required.",
        /// "form":"This field is required." }; a valid record gives "{  }" with isValid true.
        /// </summary>
        public ValidationResult Validate()
        {
            // Must come before FormValidation; without it, a second call would append the same
            // failures again and report each one twice.
            _formErrors.Clear();
            FormValidation();

            var isValid = true;
            var fieldErrors = new List<string>();
            var formValidations = new HashSet<string>();
            // Keeps only failing results and groups them by field. LINQ's GroupBy keeps groups in
            // the order each field first failed, so the payer entry comes before the employer
            // entry.
            var errorFields = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
            foreach (var errorField in errorFields)
            {
                // Any failing group makes the whole record invalid; with no groups the loop never
                // runs and isValid stays true.
                isValid = false;
                var fieldErrorMessages = new List<string>();
                // The Contains test removes repeated messages within one field, whatever equality
                // Distinct applies to the results.
                foreach (var validator in errorField.validators.Distinct())
                {
                    if (!fieldErrorMessages.Contains(validator.Message))
                    {
                        fieldErrorMessages.Add(validator.Message);
                    }
                    // The HashSet holds each message once across all fields, so "This field is
                    // required." failing on both kind fields appears once in the "form" entry.
                    formValidations.Add(validator.Message);
                }
                // Produces one entry per field, for example "Kind_of_Payer_":"This field is
                // required.|Please enter a valid Kind of Payer. ...", with the field's messages
                // joined by "|".
                fieldErrors.Add($"\"{errorField.field}\":\"{string.Join("|", fieldErrorMessages)}\"");
            }

            var formErrorJoin = string.Join("|", formValidations);
            // The "form" entry is added only when at least one message exists, so a valid record
            // gets no "form" key.
            if (formErrorJoin.Length > 0)
            {
                fieldErrors.Add($"\"{"form"}\":\"{formErrorJoin}\"");
            }

            // The doubled braces in the interpolated string produce literal braces; with no
            // entries the join is empty, which yields "{  }" with two spaces.
            return new ValidationResult(Id, isValid, $"{{ {string.Join(", ", fieldErrors)} }}");
        }

        /// <summary>
        /// Box c asks to check one Kind of Payer and one Kind of Employer: each is required and must be
        /// one of the single character codes W-2C uses.
        /// </summary>
        private void FormValidation()
        {
            // The required check and the code check run independently, so one empty field can
            // collect both of its messages under the same key.
            ValidateTrue(Kind_of_Payer_.IsEmpty(), "This field is required.", nameof(Kind_of_Payer_));
            ValidateTrue(!Kind_of_Payer_.IsSupportedPayerKind(), "Please enter a valid Kind of Payer. Enter only the single character code: A = 943 (Agricultural); H = Household Payer's; M = Military; Q = Medicare Government Emp.; X = Railroad (CT-1); F = 944 (Annual); or R = 941 (Regular).", nameof(Kind_of_Payer_));
            ValidateTrue(Kind_of_Employer_.IsEmpty(), "This field is required.", nameof(Kind_of_Employer_));
            ValidateTrue(!Kind_of_Employer_.IsSupportedEmployerKind(), "Please enter a valid Kind of Employer. Enter only the single character code: F = Federal govt.; S = State/local non-501c; T = 501c non-govt; Y = State/local 501c; or N = None Apply.", nameof(Kind_of_Employer_));
        }

        /// <summary>
        /// Adds one failing result for each name in fields when the condition is true; if the
        /// condition is false, or no names are passed, nothing is added.
        /// </summary>
        private void ValidateTrue(bool trueExpression, string message, params string[] fields)
        {
            if (trueExpression)
                foreach (string field in fields)
                    _formErrors.Add(new ValidatorResult(false, message, field));
        }

        /// <summary>
        /// Builds the flat list of named values for one transmittal, in a fixed order.
        /// </summary>
        public List<FieldData> ToFieldData()
        {
            // Builds a new list on each call from the current property values, so later edits to
            // the record do not alter a list already returned.
            List<FieldData> toReturn = new List<FieldData>();

            // Values come from the getters, so every string here is already truncated and, for
            // state, country and the two kinds, upper-cased.
            toReturn.Add(new FieldDataString() { Name = "Tax_year_#", Value = this.Tax_year_ });
            toReturn.Add(new FieldDataString() { Name = "Form_corrected_#", Value = this.Form_corrected_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_name_#", Value = this.Employers_name_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_address1_#", Value = this.Employers_address1_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_address2_#", Value = this.Employers_address2_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_city_#", Value = this.Employers_city_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_state_#", Value = this.Employers_state_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_code_#", Value = this.Employers_code_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_country_#", Value = this.Employers_country_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_phone_#", Value = this.Employers_phone_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_email_#", Value = this.Employers_email_ });
            toReturn.Add(new FieldDataString() { Name = "Kind_of_Payer_#", Value = this.Kind_of_Payer_ });
            toReturn.Add(new FieldDataString() { Name = "Kind_of_Employer_#", Value = this.Kind_of_Employer_ });
            // The flag, the count, each amount and the date are wrapped in type-specific FieldData
            // subclasses; null values are passed on as null.
            toReturn.Add(new FieldDataBool() { Name = "Thirdparty_sick_pay_#", Value = this.Thirdparty_sick_pay_ });
            toReturn.Add(new FieldDataInt() { Name = "Number_of_W2c_#", Value = this.Number_of_W2c_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_FED_EIN_#", Value = this.Employers_FED_EIN_ });
            toReturn.Add(new FieldDataString() { Name = "Establishment_number_#", Value = this.Establishment_number_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_incorrect_FED_EIN_#", Value = this.Employers_incorrect_FED_EIN_ });
            toReturn.Add(new FieldDataString() { Name = "Employers_state_ID_#", Value = this.Employers_state_ID_ });
            toReturn.Add(new FieldDataString() { Name = "Incorrect_establishment_number_#", Value = this.Incorrect_establishment_number_ });
            // The amounts follow the same _prev_/_corr_ pairing as the properties: previously
            // reported value first, then the corrected one.
            toReturn.Add(new FieldDataDecimal() { Name = "Wages_tips_prev_#", Value = this.Wages_tips_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Wages_tips_corr_#", Value = this.Wages_tips_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Federal_tax_withheld_prev_#", Value = this.Federal_tax_withheld_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Federal_tax_withheld_corr_#", Value = this.Federal_tax_withheld_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Social_security_wages_prev_#", Value = this.Social_security_wages_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Social_security_wages_corr_#", Value = this.Social_security_wages_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Social_security_withheld_prev_#", Value = this.Social_security_withheld_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Social_security_withheld_corr_#", Value = this.Social_security_withheld_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Medicare_wages_prev_#", Value = this.Medicare_wages_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Medicare_wages_corr_#", Value = this.Medicare_wages_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Medicare_tax_withheld_prev_#", Value = this.Medicare_tax_withheld_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Medicare_tax_withheld_corr_#", Value = this.Medicare_tax_withheld_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Social_security_tips_prev_#", Value = this.Social_security_tips_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Social_security_tips_corr_#", Value = this.Social_security_tips_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Allocated_tips_prev_#", Value = this.Allocated_tips_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Allocated_tips_corr_#", Value = this.Allocated_tips_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Dependent_care_prev_#", Value = this.Dependent_care_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Dependent_care_corr_#", Value = this.Dependent_care_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Nonqualified_457_prev_#", Value = this.Nonqualified_457_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Nonqualified_457_corr_#", Value = this.Nonqualified_457_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Deferred_compensation_prev_#", Value = this.Deferred_compensation_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Deferred_compensation_corr_#", Value = this.Deferred_compensation_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Sick_pay_tax_withheld_prev_#", Value = this.Sick_pay_tax_withheld_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Sick_pay_tax_withheld_corr_#", Value = this.Sick_pay_tax_withheld_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "State_wages_tips_prev_#", Value = this.State_wages_tips_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "State_wages_tips_corr_#", Value = this.State_wages_tips_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "State_income_tax_prev_#", Value = this.State_income_tax_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "State_income_tax_corr_#", Value = this.State_income_tax_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Local_wages_tips_prev_#", Value = this.Local_wages_tips_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Local_wages_tips_corr_#", Value = this.Local_wages_tips_corr_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Local_income_tax_prev_#", Value = this.Local_income_tax_prev_ });
            toReturn.Add(new FieldDataDecimal() { Name = "Local_income_tax_corr_#", Value = this.Local_income_tax_corr_ });
            toReturn.Add(new FieldDataString() { Name = "Explain_decreases_#", Value = this.Explain_decreases_ });
            toReturn.Add(new FieldDataBool() { Name = "Adjustment_made_#", Value = this.Adjustment_made_ });
            toReturn.Add(new FieldDataDate() { Name = "Date_return_filed_#", Value = this.Date_return_filed_ });
            toReturn.Add(new FieldDataString() { Name = "Contact_person_#", Value = this.Contact_person_ });
            toReturn.Add(new FieldDataString() { Name = "Contact_phone_#", Value = this.Contact_phone_ });
            toReturn.Add(new FieldDataString() { Name = "Contact_email_#", Value = this.Contact_email_ });
            toReturn.Add(new FieldDataString() { Name = "Contact_fax_#", Value = this.Contact_fax_ });
            // The derived address line comes last and is computed at this call from the four
            // stored parts.
            toReturn.Add(new FieldDataString() { Name = "Employers_City_State_Zip_#", Value = this.Employers_City_State_Zip_ });

            return toReturn;
        }
    }
}
