/*
 * Holds the values of one 2021 W-2G return as nullable text, decimal, date and flag properties.
 * Each stored text property passes through Truncate with its own length limit on both write and
 * read. ToFieldData reads every property, plus two address lines built on each read by
 * CityStateZipCountryFormatter, into a flat list of named FieldData entries. Validate clears the
 * shared error list, runs FormValidation to fill it, and then folds the failed results into a
 * brace-wrapped text of per-field and combined messages, returned in a ValidationResult keyed by
 * Id. StateFilingList hands out a fresh copy of a static, empty name array.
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
    /// Data record for one W-2G return for 2021. The attributes register it by year and form type and link it to its database operations class.
    /// </summary>
    [FormYear(2021)]
    [FormType("W-2G")]
    [DataObject]
    [DataOperationClass(typeof(W_2G_DatabaseOperations))]
    public class W_2G : IW_2G, IId, IFormValidation
    {
        /// <summary>
        /// No state filings are listed, so StateFilingList always returns an empty list.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];
        public List<string> StateFilingList()
        {
            // A new list is built from the array on every call, so a caller that adds to the
            // result changes neither the static array nor the list another caller gets.
            return new List<string>(StateFiling);
        }

        // backing store fields
        private string _For_calendar_year_;
        /// <summary>
        /// These fields are assigned only in the matching property setters below, so each holds
        /// either null or the result of Truncate with that property's limit.
        /// </summary>
        private string _Payer_phone_;
        private string _WINNERS_name1_;
        private string _Recipient_phone_;
        private string _WINNERS_name2_;
        private string _WINNERS_city_;
        private string _WINNERS_state_;
        private string _Payer_email_;
        private string _WINNERS_country_;
        private string _Recipient_email_;
        private string _WINNERS_ZIP_;
        private string _WINNERS_street_address1_;
        private string _Type_of_wager_;
        private string _WINNERS_street_address2_;
        private string _Race_;
        private string _Transaction_;
        private string _Winners_TIN_;
        private string _Cashier_;
        private string _Window_;
        private string _Second_ID_;
        private string _First_ID_;
        private string _Name_of_Locality_;
        private string _PAYERS_Federal_TIN_;
        private string _PAYERS_Telephone_number_;
        private string _WINNERS_street_address_;
        private string _PAYERS_name1_;
        private string _PAYERS_city_;
        private string _PAYERS_state_;
        private string _PAYERS_country_;
        private string _PAYERS_postal_code_;
        private string _State_;
        private string _State_identification_no_;
        private string _PAYERS_street_address1_;
        private string _PAYERS_street_address2_;
        private string _PAYERS_email_;
        private string _WINNERS_email_;
        private string _WINNERS_phone_;

        // Database Id
        public long Id { get; set; }

        /// <summary>
        /// VOID_ and CORRECTED_ are nullable, so null is a third state beside true and false;
        /// ToFieldData passes it on unchanged in a FieldDataBool.
        /// </summary>
        public bool? VOID_ { get; set; }

        public string For_calendar_year_
        {
            // The getter calls Truncate again with the same limit of 2 as the setter, so a value
            // read back goes through the same call twice; the ?. operator skips the call for null,
            // so null is stored and returned as null.
            get { return _For_calendar_year_?.Truncate(2); }
            set { _For_calendar_year_ = value?.Truncate(2); }
        }

        public bool? CORRECTED_ { get; set; }

        public string Payer_phone_
        {
            // Phone properties and postal codes use a limit of 15, names, street lines, the wager
            // type and race use 40, and the emails use 250.
            get { return _Payer_phone_?.Truncate(15); }
            set { _Payer_phone_ = value?.Truncate(15); }
        }

        public string WINNERS_name1_
        {
            get { return _WINNERS_name1_?.Truncate(40); }
            set { _WINNERS_name1_ = value?.Truncate(40); }
        }

        public string Recipient_phone_
        {
            get { return _Recipient_phone_?.Truncate(15); }
            set { _Recipient_phone_ = value?.Truncate(15); }
        }

        public string WINNERS_name2_
        {
            get { return _WINNERS_name2_?.Truncate(40); }
            set { _WINNERS_name2_ = value?.Truncate(40); }
        }

        public string WINNERS_city_
        {
            get { return _WINNERS_city_?.Truncate(40); }
            set { _WINNERS_city_ = value?.Truncate(40); }
        }

        public string WINNERS_state_
        {
            // The winner's state allows 23 characters while PAYERS_state_ and State_ allow 2, so
            // the two composed address lines receive state values of different possible lengths.
            get { return _WINNERS_state_?.Truncate(23); }
            set { _WINNERS_state_ = value?.Truncate(23); }
        }

        public string Payer_email_
        {
            get { return _Payer_email_?.Truncate(250); }
            set { _Payer_email_ = value?.Truncate(250); }
        }

        public string WINNERS_country_
        {
            get { return _WINNERS_country_?.Truncate(2); }
            set { _WINNERS_country_ = value?.Truncate(2); }
        }

        public string Recipient_email_
        {
            get { return _Recipient_email_?.Truncate(250); }
            set { _Recipient_email_ = value?.Truncate(250); }
        }

        public string WINNERS_ZIP_
        {
            get { return _WINNERS_ZIP_?.Truncate(15); }
            set { _WINNERS_ZIP_ = value?.Truncate(15); }
        }

        public string WINNERS_street_address1_
        {
            get { return _WINNERS_street_address1_?.Truncate(40); }
            set { _WINNERS_street_address1_ = value?.Truncate(40); }
        }

        public string Type_of_wager_
        {
            get { return _Type_of_wager_?.Truncate(40); }
            set { _Type_of_wager_ = value?.Truncate(40); }
        }

        public string WINNERS_street_address2_
        {
            get { return _WINNERS_street_address2_?.Truncate(40); }
            set { _WINNERS_street_address2_ = value?.Truncate(40); }
        }

        /// <summary>
        /// Money amounts are nullable decimals with no limit or rounding applied here; a null
        /// amount reaches ToFieldData as null inside a FieldDataDecimal.
        /// </summary>
        public decimal? Federal_income_tax_withheld_ { get; set; }

        public string Race_
        {
            get { return _Race_?.Truncate(40); }
            set { _Race_ = value?.Truncate(40); }
        }

        public string Transaction_
        {
            // Transaction, cashier, window, both ID fields and the state identification number
            // share a limit of 20.
            get { return _Transaction_?.Truncate(20); }
            set { _Transaction_ = value?.Truncate(20); }
        }

        public string Winners_TIN_
        {
            // Both TIN properties use a limit of 11; no format check is made on them here, and
            // FormValidation adds none either.
            get { return _Winners_TIN_?.Truncate(11); }
            set { _Winners_TIN_ = value?.Truncate(11); }
        }

        public string Cashier_
        {
            get { return _Cashier_?.Truncate(20); }
            set { _Cashier_ = value?.Truncate(20); }
        }

        public string Window_
        {
            get { return _Window_?.Truncate(20); }
            set { _Window_ = value?.Truncate(20); }
        }

        public string Second_ID_
        {
            get { return _Second_ID_?.Truncate(20); }
            set { _Second_ID_ = value?.Truncate(20); }
        }

        public string First_ID_
        {
            get { return _First_ID_?.Truncate(20); }
            set { _First_ID_ = value?.Truncate(20); }
        }

        public decimal? Winnings_identical_wagers_ { get; set; }

        public decimal? State_winnings_ { get; set; }

        public decimal? Local_winnings_ { get; set; }

        public string Name_of_Locality_
        {
            get { return _Name_of_Locality_?.Truncate(15); }
            set { _Name_of_Locality_ = value?.Truncate(15); }
        }

        public decimal? State_income_tax_withheld_ { get; set; }

        public decimal? Local_income_tax_withheld_ { get; set; }

        public decimal? Reportable_winnings_ { get; set; }

        /// <summary>
        /// Date_won_ is stored as given and passed unchanged into a FieldDataDate by ToFieldData.
        /// </summary>
        public DateTime? Date_won_ { get; set; }

        public string PAYERS_Federal_TIN_
        {
            get { return _PAYERS_Federal_TIN_?.Truncate(11); }
            set { _PAYERS_Federal_TIN_ = value?.Truncate(11); }
        }

        public string PAYERS_Telephone_number_
        {
            get { return _PAYERS_Telephone_number_?.Truncate(15); }
            set { _PAYERS_Telephone_number_ = value?.Truncate(15); }
        }

        /// <summary>
        /// WINNERS_street_address_ is stored apart from the numbered WINNERS_street_address1_ and
        /// WINNERS_street_address2_ lines; setting one leaves the others as they were.
        /// </summary>
        public string WINNERS_street_address_
        {
            get { return _WINNERS_street_address_?.Truncate(40); }
            set { _WINNERS_street_address_ = value?.Truncate(40); }
        }

        public string PAYERS_name1_
        {
            get { return _PAYERS_name1_?.Truncate(40); }
            set { _PAYERS_name1_ = value?.Truncate(40); }
        }

        public string PAYERS_city_
        {
            get { return _PAYERS_city_?.Truncate(40); }
            set { _PAYERS_city_ = value?.Truncate(40); }
        }

        public string PAYERS_state_
        {
            get { return _PAYERS_state_?.Truncate(2); }
            set { _PAYERS_state_ = value?.Truncate(2); }
        }

        public string PAYERS_country_
        {
            get { return _PAYERS_country_?.Truncate(2); }
            set { _PAYERS_country_ = value?.Truncate(2); }
        }

        public string PAYERS_postal_code_
        {
            get { return _PAYERS_postal_code_?.Truncate(15); }
            set { _PAYERS_postal_code_ = value?.Truncate(15); }
        }

        public string State_
        {
            get { return _State_?.Truncate(2); }
            set { _State_ = value?.Truncate(2); }
        }

        public string State_identification_no_
        {
            get { return _State_identification_no_?.Truncate(20); }
            set { _State_identification_no_ = value?.Truncate(20); }
        }

        public string PAYERS_street_address1_
        {
            get { return _PAYERS_street_address1_?.Truncate(40); }
            set { _PAYERS_street_address1_ = value?.Truncate(40); }
        }

        public string PAYERS_street_address2_
        {
            get { return _PAYERS_street_address2_?.Truncate(40); }
            set { _PAYERS_street_address2_ = value?.Truncate(40); }
        }

        public string PAYERS_email_
        {
            get { return _PAYERS_email_?.Truncate(250); }
            set { _PAYERS_email_ = value?.Truncate(250); }
        }

        public string WINNERS_email_
        {
            get { return _WINNERS_email_?.Truncate(250); }
            set { _WINNERS_email_ = value?.Truncate(250); }
        }

        public string WINNERS_phone_
        {
            get { return _WINNERS_phone_?.Truncate(15); }
            set { _WINNERS_phone_ = value?.Truncate(15); }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string PAYERS_city_state_country_zip_
        {
            get
            {
                // A new formatter is made on each read, and it gets its parts through the
                // properties rather than the fields, so it sees them after Truncate; a null part
                // is handed over as null.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = PAYERS_city_;
                formatter.State = PAYERS_state_;
                formatter.Zip = PAYERS_postal_code_;
                formatter.Country = PAYERS_country_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Computed on each read from the truncated city, state, ZIP and country; it is not stored.
        /// </summary>
        public string WINNERS_city_state_country_zip_
        {
            get
            {
                // The winner's line uses WINNERS_ZIP_ where the payer's uses PAYERS_postal_code_,
                // and the state given here may be up to 23 characters long.
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = WINNERS_city_;
                formatter.State = WINNERS_state_;
                formatter.Zip = WINNERS_ZIP_;
                formatter.Country = WINNERS_country_;

                return formatter.Format();
            }
        }

        /// <summary>
        /// Shared between Validate and FormValidation: FormValidation is where results would be
        /// added, and Validate reads them right after; the list lives with the instance, so it
        /// keeps the last run's results until the next Validate call.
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
            // FormValidation has an empty body, so after the Clear the list stays empty and every
            // call yields the valid result.
            FormValidation();

            var isValid = true;
            var fieldErrors = new List<string>();
            var formValidations = new HashSet<string>();
            // Only failed results are kept, grouped by Field; GroupBy yields groups in the order
            // each field first appears. For example, failures (A, m1), (B, m2), (A, m1) give group
            // A with two entries and then group B with one.
            var errorFields = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
            foreach (var errorField in errorFields)
            {
                // Any group at all means at least one failure, so entering this loop body is
                // enough to mark the record invalid.
                isValid = false;
                var fieldErrorMessages = new List<string>();
                // Distinct relies on the equality of ValidatorResult, so the Contains check below
                // is what keeps a field's messages unique by their text.
                foreach (var validator in errorField.validators.Distinct())
                {
                    if (!fieldErrorMessages.Contains(validator.Message))
                    {
                        fieldErrorMessages.Add(validator.Message);
                    }
                    // Every message also goes into the set for the combined form entry, where a
                    // message shared by two fields appears once; in the example the set holds m1
                    // and m2.
                    formValidations.Add(validator.Message);
                }
                // The field name and its messages are placed inside quotes as they are, with the
                // messages joined by a pipe; group A in the example gives "A":"m1".
                fieldErrors.Add($"\"{errorField.field}\":\"{string.Join("|", fieldErrorMessages)}\"");
            }

            var formErrorJoin = string.Join("|", formValidations);
            // An empty join means there were no failures, and then no form entry is added; in the
            // example it holds m1 and m2 joined by a pipe, in the set's enumeration order, and is
            // appended after the per-field entries.
            if (formErrorJoin.Length > 0)
            {
                fieldErrors.Add($"\"{"form"}\":\"{formErrorJoin}\"");
            }

            // The doubled braces in the interpolated string become literal braces around the
            // comma-joined entries, so the example gives { "A":"m1", "B":"m2", "form":"m1|m2" },
            // and an empty list gives a brace, two spaces and a closing brace.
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
            // Entries are added in a fixed order, and each reads the property rather than the
            // backing field, so strings arrive after Truncate and nullable values arrive as null
            // when unset.
            var fields = new List<FieldData>();
            fields.Add(new FieldDataBool() { Name = "VOID_#", Value = VOID_ });
            fields.Add(new FieldDataString() { Name = "For_calendar_year_#", Value = For_calendar_year_ });
            fields.Add(new FieldDataBool() { Name = "CORRECTED_#", Value = CORRECTED_ });
            fields.Add(new FieldDataString() { Name = "Payer_phone_#", Value = Payer_phone_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_name1_#", Value = WINNERS_name1_ });
            fields.Add(new FieldDataString() { Name = "Recipient_phone_#", Value = Recipient_phone_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_name2_#", Value = WINNERS_name2_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_city_#", Value = WINNERS_city_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_state_#", Value = WINNERS_state_ });
            fields.Add(new FieldDataString() { Name = "Payer_email_#", Value = Payer_email_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_country_#", Value = WINNERS_country_ });
            fields.Add(new FieldDataString() { Name = "Recipient_email_#", Value = Recipient_email_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_ZIP_#", Value = WINNERS_ZIP_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_street_address1_#", Value = WINNERS_street_address1_ });
            fields.Add(new FieldDataString() { Name = "Type_of_wager_#", Value = Type_of_wager_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_street_address2_#", Value = WINNERS_street_address2_ });
            fields.Add(new FieldDataDecimal() { Name = "Federal_income_tax_withheld_#", Value = Federal_income_tax_withheld_ });
            fields.Add(new FieldDataString() { Name = "Race_#", Value = Race_ });
            fields.Add(new FieldDataString() { Name = "Transaction_#", Value = Transaction_ });
            fields.Add(new FieldDataString() { Name = "Winners_TIN_#", Value = Winners_TIN_ });
            fields.Add(new FieldDataString() { Name = "Cashier_#", Value = Cashier_ });
            fields.Add(new FieldDataString() { Name = "Window_#", Value = Window_ });
            fields.Add(new FieldDataString() { Name = "Second_ID_#", Value = Second_ID_ });
            fields.Add(new FieldDataString() { Name = "First_ID_#", Value = First_ID_ });
            fields.Add(new FieldDataDecimal() { Name = "Winnings_identical_wagers_#", Value = Winnings_identical_wagers_ });
            fields.Add(new FieldDataDecimal() { Name = "State_winnings_#", Value = State_winnings_ });
            fields.Add(new FieldDataDecimal() { Name = "Local_winnings_#", Value = Local_winnings_ });
            fields.Add(new FieldDataString() { Name = "Name_of_Locality_#", Value = Name_of_Locality_ });
            fields.Add(new FieldDataDecimal() { Name = "State_income_tax_withheld_#", Value = State_income_tax_withheld_ });
            fields.Add(new FieldDataDecimal() { Name = "Local_income_tax_withheld_#", Value = Local_income_tax_withheld_ });
            fields.Add(new FieldDataDecimal() { Name = "Reportable_winnings_#", Value = Reportable_winnings_ });
            // The date is the only FieldDataDate entry; the flags use FieldDataBool and the
            // amounts FieldDataDecimal, so each entry's type follows its property's type.
            fields.Add(new FieldDataDate() { Name = "Date_won_#", Value = Date_won_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_Federal_TIN_#", Value = PAYERS_Federal_TIN_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_Telephone_number_#", Value = PAYERS_Telephone_number_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_street_address_#", Value = WINNERS_street_address_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_name1_#", Value = PAYERS_name1_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_city_#", Value = PAYERS_city_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_state_#", Value = PAYERS_state_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_country_#", Value = PAYERS_country_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_postal_code_#", Value = PAYERS_postal_code_ });
            fields.Add(new FieldDataString() { Name = "State_#", Value = State_ });
            fields.Add(new FieldDataString() { Name = "State_identification_no_#", Value = State_identification_no_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_street_address1_#", Value = PAYERS_street_address1_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_street_address2_#", Value = PAYERS_street_address2_ });
            fields.Add(new FieldDataString() { Name = "PAYERS_email_#", Value = PAYERS_email_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_email_#", Value = WINNERS_email_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_phone_#", Value = WINNERS_phone_ });
            // The two composed address lines come last and are built at this moment from the
            // current city, state, ZIP and country values, so later changes to those parts do not
            // show in the list already returned.
            fields.Add(new FieldDataString() { Name = "PAYERS_city_state_country_zip_#", Value = PAYERS_city_state_country_zip_ });
            fields.Add(new FieldDataString() { Name = "WINNERS_city_state_country_zip_#", Value = WINNERS_city_state_country_zip_ });
            return fields;
        }

        /// <summary>
        /// Removes the underscore only when a digit follows it: "_1" gives "1", "_ab" stays as it is.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            // The length check comes before indexing so that value[1] is never read on a string of
            // length 0 or 1; value must not be null, since value.Length is read first.
            if (value.Length >= 2 && value[0] == '_' && char.IsDigit(value[1]))
            {
                // Substring(1) drops only the first character, so "_12" gives "12", while "__1"
                // fails the digit test on its second character and is returned as it is.
                return value.Substring(1);
            }
            return value;
        }
    }
}
