/*
 * Holds the 2021 1099-CAP form data as nullable properties, flattens it into named FieldData
 * entries, and checks it for errors. Every string property runs its value through Truncate with a
 * fixed limit, both when it is stored and when it is read. ToFieldData gives one entry per
 * property plus two composite address lines built by CityStateZipCountryFormatter. Validate starts
 * by clearing the shared _formErrors list. It runs the payer and recipient rules only when the
 * runtime instance also implements IFireFormPayer or IFireFormRecipient. Then it groups the
 * failures by field into a JSON-style string inside a ValidationResult.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LanviLor;
using FireFormValidations;
using FireFormInterfaces.Forms2021;
using FireFormInterfaces;

namespace RalriTo.Forms2021
{
    /// <summary>
    /// Attributes tag the class with form year 2021, the form type "1099-CAP", a data-object marker
    /// and _1099_CAP_DatabaseOperations as its data operation class.
    /// </summary>
    [FormYear(2021)]
    [FormType("1099-CAP")]
    [DataObject]
    [DataOperationClass(typeof(_1099_CAP_DatabaseOperations))]
    public class _1099_CAP : I_1099_CAP, IId, IFormValidation
    {
        /// <summary>
        /// Backing fields for the string properties below. They are written only through the
        /// property setters, so they hold values that have already passed through that property's
        /// Truncate limit.
        /// </summary>
        private string _CORPORATIONS_phone_;
        private string _CREDITORS_telephone_number_;
        private string _Account_number_;
        private string _CORPORATIONS_Name1_;
        private string _CORPORATIONS_state_;
        private string _CORPORATIONS_country_code_;
        private string _CORPORATIONS_ZIP_code_;
        private string _SHAREHOLDERS_TIN_;
        private string _SHAREHOLDERS_Name1_;
        private string _SHAREHOLDERS_Name2_;
        private string _SHAREHOLDERS_city_;
        private string _SHAREHOLDERS_country_;
        private string _SHAREHOLDERS_ZIP_;
        private string _CORPORATIONS_TIN_;
        private string _Box5_;
        private string _Classes_stock_exchange_;
        private string _CORPORATIONS_Name2_;
        private string _CORPORATIONS_city_;
        private string _CORPORATIONS_address1_;
        private string _CORPORATIONS_address2_;
        private string _SHAREHOLDERS_address1_;
        private string _SHAREHOLDERS_address2_;
        private string _For_calendar_year_;
        private string _SHAREHOLDERS_state_;
        private string _SHAREHOLDERS_phone_;
        private string _SHAREHOLDERS_email_;
        private string _CORPORATIONS_email_;
        /// <summary>
        /// Returns a new list built from the static StateFiling array, so a caller can change the
        /// list without touching the shared array. StateFiling has no elements, so the result is an
        /// empty list.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        /// <summary>
        /// Static and readonly, so every instance shares this one array; it is only ever copied out
        /// by StateFilingList.
        /// </summary>
        private static readonly string[] StateFiling = new string[] {

        };
        /// <summary>
        /// Collects one ValidatorResult per failed rule and field. ValidateTrue and ValidateFalse
        /// append to it, and Validate clears it first. A result therefore reflects only the latest
        /// run, but the entries stay on the instance until the next run.
        /// </summary>
        private List<ValidatorResult> _formErrors = new List<ValidatorResult>();

        /// <summary>
        /// A list of all database fields (columns) in the payer table
        /// </summary>
        private HashSet<string> _payerFields = new HashSet<string>()
        {


        };
        /// <summary>
        /// A list of all database fields (columns) in the recipient table
        /// </summary>
        private HashSet<string> _recipientFields = new HashSet<string>()
        {

        };



        /// <summary>
        /// Parameterless constructor that sets nothing, so every property starts as null and Id
        /// starts as 0.
        /// </summary>
        public _1099_CAP()
        {
        }




        /// <summary>
        /// Row key for the form, passed unchanged into the ValidationResult that Validate returns.
        /// </summary>
        public long Id
        {
            get; set;
        }

        
        /// <summary>
        /// Tri-state flag, where null means unset, exported as a FieldDataBool under "VOID_#".
        /// </summary>
        public bool? VOID_
        {
            get; set;
        }

        
        /// <summary>
        /// The ?. operator keeps null as null, so an unset phone is never turned into an empty
        /// string. Any other value goes through Truncate(15) on both write and read.
        /// </summary>
        public string CORPORATIONS_phone_
        {
            get
            {
                return _CORPORATIONS_phone_?.Truncate(15);
            }
            set
            {
                _CORPORATIONS_phone_ = value?.Truncate(15);
            }
        }
        
        /// <summary>
        /// Nullable flag, exported by ToFieldData as a FieldDataBool named "CORRECTED_#".
        /// </summary>
        public bool? CORRECTED_
        {
            get; set;
        }

        
        /// <summary>
        /// Same 15-character Truncate pattern as the other phone properties; null passes through
        /// unchanged.
        /// </summary>
        public string CREDITORS_telephone_number_
        {
            get
            {
                return _CREDITORS_telephone_number_?.Truncate(15);
            }
            set
            {
                _CREDITORS_telephone_number_ = value?.Truncate(15);
            }
        }
        
        /// <summary>
        /// Limit of 20 applied on both set and get.
        /// </summary>
        public string Account_number_
        {
            get
            {
                return _Account_number_?.Truncate(20);
            }
            set
            {
                _Account_number_ = value?.Truncate(20);
            }
        }
        
        /// <summary>
        /// Limit of 40, the same limit used by every name, city and street-address property in this
        /// class.
        /// </summary>
        public string CORPORATIONS_Name1_
        {
            get
            {
                return _CORPORATIONS_Name1_?.Truncate(40);
            }
            set
            {
                _CORPORATIONS_Name1_ = value?.Truncate(40);
            }
        }
        
        /// <summary>
        /// Limit of 2 for the corporation state. It feeds CorporationS_city_state_country_zip_ as
        /// formatter.State.
        /// </summary>
        public string CORPORATIONS_state_
        {
            get
            {
                return _CORPORATIONS_state_?.Truncate(2);
            }
            set
            {
                _CORPORATIONS_state_ = value?.Truncate(2);
            }
        }
        
        /// <summary>
        /// Limit of 2; this value becomes formatter.Country for the corporation's composite address
        /// line.
        /// </summary>
        public string CORPORATIONS_country_code_
        {
            get
            {
                return _CORPORATIONS_country_code_?.Truncate(2);
            }
            set
            {
                _CORPORATIONS_country_code_ = value?.Truncate(2);
            }
        }
        
        /// <summary>
        /// Limit of 15, the same as the shareholder ZIP; it becomes formatter.Zip for the
        /// corporation's composite line.
        /// </summary>
        public string CORPORATIONS_ZIP_code_
        {
            get
            {
                return _CORPORATIONS_ZIP_code_?.Truncate(15);
            }
            set
            {
                _CORPORATIONS_ZIP_code_ = value?.Truncate(15);
            }
        }
        
        /// <summary>
        /// Limit of 11, matching CORPORATIONS_TIN_.
        /// </summary>
        public string SHAREHOLDERS_TIN_
        {
            get
            {
                return _SHAREHOLDERS_TIN_?.Truncate(11);
            }
            set
            {
                _SHAREHOLDERS_TIN_ = value?.Truncate(11);
            }
        }
        
        public string SHAREHOLDERS_Name1_
        {
            get
            {
                return _SHAREHOLDERS_Name1_?.Truncate(40);
            }
            set
            {
                _SHAREHOLDERS_Name1_ = value?.Truncate(40);
            }
        }
        
        public string SHAREHOLDERS_Name2_
        {
            get
            {
                return _SHAREHOLDERS_Name2_?.Truncate(40);
            }
            set
            {
                _SHAREHOLDERS_Name2_ = value?.Truncate(40);
            }
        }
        
        /// <summary>
        /// Limit of 40; this value becomes formatter.City for the shareholder's composite line.
        /// </summary>
        public string SHAREHOLDERS_city_
        {
            get
            {
                return _SHAREHOLDERS_city_?.Truncate(40);
            }
            set
            {
                _SHAREHOLDERS_city_ = value?.Truncate(40);
            }
        }
        
        /// <summary>
        /// Limit of 2; this value becomes formatter.Country in
        /// SHAREHOLDERS_city_state_country_zip_.
        /// </summary>
        public string SHAREHOLDERS_country_
        {
            get
            {
                return _SHAREHOLDERS_country_?.Truncate(2);
            }
            set
            {
                _SHAREHOLDERS_country_ = value?.Truncate(2);
            }
        }
        
        public string SHAREHOLDERS_ZIP_
        {
            get
            {
                return _SHAREHOLDERS_ZIP_?.Truncate(15);
            }
            set
            {
                _SHAREHOLDERS_ZIP_ = value?.Truncate(15);
            }
        }
        
        /// <summary>
        /// Not truncated, since only string properties carry a limit; exported as a FieldDataDate.
        /// </summary>
        public DateTime? Date_sale_exchange_
        {
            get; set;
        }

        
        public string CORPORATIONS_TIN_
        {
            get
            {
                return _CORPORATIONS_TIN_?.Truncate(11);
            }
            set
            {
                _CORPORATIONS_TIN_ = value?.Truncate(11);
            }
        }
        
        /// <summary>
        /// Nullable int with no limit, exported as a FieldDataInt under "No_shares_exchange_#".
        /// </summary>
        public int? No_shares_exchange_
        {
            get; set;
        }

        
        /// <summary>
        /// Limit of 60, the longest limit here apart from the two email properties.
        /// </summary>
        public string Box5_
        {
            get
            {
                return _Box5_?.Truncate(60);
            }
            set
            {
                _Box5_ = value?.Truncate(60);
            }
        }
        
        /// <summary>
        /// Limit of 60, the same as Box5_.
        /// </summary>
        public string Classes_stock_exchange_
        {
            get
            {
                return _Classes_stock_exchange_?.Truncate(60);
            }
            set
            {
                _Classes_stock_exchange_ = value?.Truncate(60);
            }
        }
        
        public string CORPORATIONS_Name2_
        {
            get
            {
                return _CORPORATIONS_Name2_?.Truncate(40);
            }
            set
            {
                _CORPORATIONS_Name2_ = value?.Truncate(40);
            }
        }
        
        public string CORPORATIONS_city_
        {
            get
            {
                return _CORPORATIONS_city_?.Truncate(40);
            }
            set
            {
                _CORPORATIONS_city_ = value?.Truncate(40);
            }
        }
        
        public string CORPORATIONS_address1_
        {
            get
            {
                return _CORPORATIONS_address1_?.Truncate(40);
            }
            set
            {
                _CORPORATIONS_address1_ = value?.Truncate(40);
            }
        }
        
        public string CORPORATIONS_address2_
        {
            get
            {
                return _CORPORATIONS_address2_?.Truncate(40);
            }
            set
            {
                _CORPORATIONS_address2_ = value?.Truncate(40);
            }
        }
        
        public string SHAREHOLDERS_address1_
        {
            get
            {
                return _SHAREHOLDERS_address1_?.Truncate(40);
            }
            set
            {
                _SHAREHOLDERS_address1_ = value?.Truncate(40);
            }
        }
        
        public string SHAREHOLDERS_address2_
        {
            get
            {
                return _SHAREHOLDERS_address2_?.Truncate(40);
            }
            set
            {
                _SHAREHOLDERS_address2_ = value?.Truncate(40);
            }
        }
        
        /// <summary>
        /// Nullable decimal, stored as given and exported as a FieldDataDecimal.
        /// </summary>
        public decimal? Aggregate_amount_
        {
            get; set;
        }

        
        /// <summary>
        /// Limit of 2 on both set and get, like the two-letter state and country properties.
        /// </summary>
        public string For_calendar_year_
        {
            get
            {
                return _For_calendar_year_?.Truncate(2);
            }
            set
            {
                _For_calendar_year_ = value?.Truncate(2);
            }
        }
        
        /// <summary>
        /// Limit of 23, unlike the 2-character limit on CORPORATIONS_state_. The shareholder line's
        /// formatter.State can therefore receive up to 23 characters.
        /// </summary>
        public string SHAREHOLDERS_state_
        {
            get
            {
                return _SHAREHOLDERS_state_?.Truncate(23);
            }
            set
            {
                _SHAREHOLDERS_state_ = value?.Truncate(23);
            }
        }
        
        public string SHAREHOLDERS_phone_
        {
            get
            {
                return _SHAREHOLDERS_phone_?.Truncate(15);
            }
            set
            {
                _SHAREHOLDERS_phone_ = value?.Truncate(15);
            }
        }
        
        /// <summary>
        /// Limit of 250, shared with CORPORATIONS_email_.
        /// </summary>
        public string SHAREHOLDERS_email_
        {
            get
            {
                return _SHAREHOLDERS_email_?.Truncate(250);
            }
            set
            {
                _SHAREHOLDERS_email_ = value?.Truncate(250);
            }
        }
        
        public string CORPORATIONS_email_
        {
            get
            {
                return _CORPORATIONS_email_?.Truncate(250);
            }
            set
            {
                _CORPORATIONS_email_ = value?.Truncate(250);
            }
        }

        /// <summary>
        /// Read-only and computed on every get with a fresh formatter, so it has no backing field
        /// and always reflects the current corporation city, state, ZIP and country. Its inputs are
        /// the already-truncated property values.
        /// </summary>
        public string CORPORATIONS_city_state_country_zip_ {
            get {
                CityStateZipCountryFormatter formatter = new CityStateZipCountryFormatter();
                formatter.City = CORPORATIONS_city_;
                formatter.State = CORPORATIONS_state_;
                formatter.Zip = CORPORATIONS_ZIP_code_;
                formatter.Country = CORPORATIONS_country_code_;

                return formatter.Format();
            }
        }
        /// <summary>
        /// Same construction as the corporation line, but fed from the shareholder properties. It
        /// uses SHAREHOLDERS_country_ and the 23-character SHAREHOLDERS_state_.
        /// </summary>
        public string SHAREHOLDERS_city_state_country_zip_ {
            get {
                CityStateZipCountryFormatter formatter = new CityStateZipCountryFormatter();
                formatter.City = SHAREHOLDERS_city_;
                formatter.State = SHAREHOLDERS_state_;
                formatter.Zip = SHAREHOLDERS_ZIP_;
                formatter.Country = SHAREHOLDERS_country_;

                return formatter.Format();
            }
        }
        
        

        /// <summary>
        /// Gets the field name of the payer value with the specified name
        /// </summary>
        /// <param name="payerFieldName">The database name of the field to get</param>
        /// <returns>The field name as a string</returns>
        private string PayerToField(string payerFieldName)
        {
            // The switch has no cases, so every payer property name maps to "". As a result, all
            // payer failures are recorded under the field key "".
            switch (payerFieldName)
            {
                
                default:
                    return "";
            }
        }

        /// <summary>
        /// Gets the field name of the recipient value with the specified name
        /// </summary>
        /// <param name="recipientFieldName">The database name of the field to get</param>
        /// <returns>The field name as a string</returns>
        private string RecipientToField(string recipientFieldName)
        {
            // No cases either, so recipient failures are also recorded under "". They group
            // together with payer failures in Validate.
            switch (recipientFieldName)
            {

                default:
                    return "";
            }
        }

        /// <summary>
        /// Builds the result in four stages: it resets the errors, runs the rule sets, groups the
        /// failures by field, and serializes them. The returned ValidationResult carries Id, an
        /// overall validity flag and the assembled string.
        /// </summary>
        public ValidationResult Validate()
        {
            // Must come before any rule runs. Otherwise failures from an earlier call would stay
            // in _formErrors and be reported again.
            _formErrors.Clear();

            // A type test on the runtime instance: the payer rules run only if the object also
            // implements IFireFormPayer. The same applies to the recipient rules below.
            if (this is IFireFormPayer payer)
            {
                PayerValidation(payer);
            }

            if (this is IFireFormRecipient recipient)
            {
                RecipientValidation(recipient);
            }

            // Runs after the payer and recipient rules. Its body adds nothing, so only those two
            // rule sets can produce failures.
            FormValidation();


            // All three flags start true and are only ever switched to false. With no failures the
            // form is valid and neither the isPayerValid nor the isRecipientValid entry is
            // written.
            bool isFormValid = true;
            bool isPayerValid = true;
            bool isRecipientValid = true;

            List<string> errors = new List<string>();
            // A set, so a message that fails on several fields appears once in the final "form"
            // entry.
            HashSet<string> rows = new HashSet<string>();

            // Keeps only failed results and groups them by Field. Because both field mappers
            // return "", every failure currently falls into a single group keyed "".
            var results = _formErrors
                .Where(q => q.IsValid == false)
                .GroupBy(
                    q => q.Field,
                    (key, g) => new { Field = key, validators = g.ToList() });

            foreach (var result in results)
            {
                // Any group at all means at least one failure, so the form is marked invalid.
                isFormValid = false;

                var rowErrors = new List<string>();
                // Distinct depends on ValidatorResult's equality, so the Contains check below is
                // what removes repeated message text within a field. For example, two "This field
                // is required." failures on the same key give one entry.
                foreach (var message in result.validators.Distinct())
                {
                    if (!rowErrors.Contains(message.Message))
                    {
                        rowErrors.Add(message.Message);
                    }
                    // Added for every message, including ones skipped for this row, so rows
                    // gathers each distinct message across all fields.
                    rows.Add(message.Message);
                }

                // Example: messages "This field is required." and "Please enter a valid ZIP code."
                // join to "This field is required.|Please enter a valid ZIP code.".
                string combinedErrors = string.Join("|", rowErrors);
                
                // _payerFields has no entries and nothing adds to it, so this branch does not
                // fire. The same holds for _recipientFields below.
                if (_payerFields.Contains(result.Field))
                {
                    isPayerValid = false;
                }

                if (_recipientFields.Contains(result.Field))
                {
                    isRecipientValid = false;
                }

                // Each entry has the form "field":"messages". With the key "" the entry reads
                // "":"This field is required.|...".
                errors.Add(($"\"{result.Field}\":\"{combinedErrors}\""));
            }

            if (!isPayerValid)
            {
                errors.Add($"\"{nameof(isPayerValid)}\":\"false\"");
            }
            if (!isRecipientValid)
            {
                errors.Add($"\"{nameof(isRecipientValid)}\":\"false\"");
            }

            // Joins the distinct messages from all fields. The "form" entry is added only when at
            // least one failure exists.
            string combinedRows = string.Join("|", rows);
            if (combinedRows.Length > 0)
            {
                errors.Add($"\"form\":\"{combinedRows}\"");
            }

            // With no errors, string.Join returns "", so the result is "{  }" and isFormValid
            // stays true. Otherwise the entries are comma-separated inside the braces.
            string json = "{ " + string.Join(", ", errors) + " }";
            ValidationResult vr = new ValidationResult(Id, isFormValid, json);
            return vr;
        }
        
        /// <summary>
        /// Place for rules specific to this form; the body is empty, so it adds nothing to
        /// _formErrors.
        /// </summary>
        private void FormValidation()
        {

            

        }

        /// <summary>
        /// Each rule is phrased as a failure condition for ValidateTrue. Each format rule first
        /// checks !IsEmpty, so an empty value gets only "This field is required." and not a format
        /// message as well. Phone number and email have no required rule and are checked only when
        /// present.
        /// </summary>
        private void PayerValidation(IFireFormPayer payer)
        {
            ValidateTrue(
                trueExpression: payer.TinNumber.IsEmpty(),
                message: "This field is required.",
                fields: new[] { PayerToField(nameof(payer.TinNumber)) });
            ValidateTrue(
                trueExpression: payer.Name.IsEmpty(),
                message: "This field is required.",
                fields: new[] { PayerToField(nameof(payer.Name)) });
            ValidateTrue(
                trueExpression: !payer.Name.IsEmpty() && !payer.Name.IsMatch(@"^[a-zA-Z0-9,.&'\- ]*$|^$"),
                message: "Payer name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
                fields: new[] { PayerToField(nameof(payer.Name)) });
            ValidateTrue(
                trueExpression: payer.StreetAddress.IsEmpty(),
                message: "This field is required.",
                fields: new[] { PayerToField(nameof(payer.StreetAddress)) });
            ValidateTrue(
                trueExpression: payer.Country.IsEmpty(),
                message: "This field is required.",
                fields: new[] { PayerToField(nameof(payer.Country)) });
            // The payer country must be exactly "US" once it is non-empty.
            ValidateTrue(
                trueExpression: !payer.Country.IsEmpty() && !payer.Country.IsMatch(@"^(US)$"),
                message: "Only US is accepted for Payer country.",
                fields: new[] { PayerToField(nameof(payer.Country)) });
            ValidateTrue(
                trueExpression: payer.State.IsEmpty(),
                message: "This field is required.",
                fields: new[] { PayerToField(nameof(payer.State)) });
            // Checks the payer state against a fixed list of two-letter codes; it runs only when
            // the state is non-empty.
            ValidateTrue(
                trueExpression: !payer.State.IsEmpty() && !payer.State.IsMatch(@"^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"),
                message: "Please enter a valid state code.",
                fields: new[] { PayerToField(nameof(payer.State)) });
            ValidateTrue(
                trueExpression: payer.City.IsEmpty(),
                message: "This field is required.",
                fields: new[] { PayerToField(nameof(payer.City)) });
            ValidateTrue(
                trueExpression: payer.PostalCode.IsEmpty(),
                message: "This field is required.",
                fields: new[] { PayerToField(nameof(payer.PostalCode)) });
            // Accepts five digits, nine digits, or five digits, a hyphen and four digits. For
            // example, "12345", "123456789" and "12345-6789" pass, while "1234" fails.
            ValidateTrue(
                trueExpression: !payer.PostalCode.IsEmpty() && !payer.PostalCode.IsMatch(@"^(\d{5})$|^(\d{9})$|^(\d{5})-(\d{4})$"),
                message: "Please enter a valid ZIP code.",
                fields: new[] { PayerToField(nameof(payer.PostalCode)) });
            // Optional parentheses, hyphens and spaces are allowed around three, three and four
            // digits. For example, "(555) 123-4567" matches: "(" then "555", ")", one space,
            // "123", "-", "4567".
            ValidateTrue(
                trueExpression: !payer.PhoneNumber.IsEmpty() && !payer.PhoneNumber.IsMatch(@"^\(?\d{3}\)?-? *\d{3}-? *-?\d{4}$"),
                message: "Please enter a valid phone number.",
                fields: new[] { PayerToField(nameof(payer.PhoneNumber)) });
            ValidateTrue(
                trueExpression: !payer.Email.IsEmpty() && !payer.Email.IsMatch(@"^.+@[a-zA-Z0-9-]+\.[a-zA-Z0-9-.]+$"),
                message: "Please enter a valid email.",
                fields: new[] { PayerToField(nameof(payer.Email)) });
        }

        /// <summary>
        /// Uses the same failure-condition style as the payer rules. FirstName is optional, while
        /// LastName, StreetAddress1, Country, State, City and PostalCode are required. Format
        /// checks run only on non-empty values.
        /// </summary>
        private void RecipientValidation(IFireFormRecipient recipient)
        {
            // The recipient TIN is required unless the instance also implements I_1095_B.
            if (!(this is I_1095_B))
            {
                ValidateTrue(
                    trueExpression: recipient.TinNumber.IsEmpty(),
                    message: "This field is required.",
                    fields: new[] { RecipientToField(nameof(recipient.TinNumber)) });
            }
            ValidateTrue(
                trueExpression: !recipient.FirstName.IsEmpty() && !recipient.FirstName.IsMatch(@"^[a-zA-Z0-9,.&'\- ]*$|^$"),
                message: "Recipient first name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
                fields: new[] { RecipientToField(nameof(recipient.FirstName)) });
            ValidateTrue(
                trueExpression: recipient.LastName.IsEmpty(),
                message: "This field is required.",
                fields: new[] { RecipientToField(nameof(recipient.LastName)) });
            ValidateTrue(
                trueExpression: !recipient.LastName.IsEmpty() && !recipient.LastName.IsMatch(@"^[a-zA-Z0-9,.&'\- ]*$|^$"),
                message: "Recipient last name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
                fields: new[] { RecipientToField(nameof(recipient.LastName)) });
            ValidateTrue(
                trueExpression: !recipient.MiddleName.IsEmpty() && !recipient.MiddleName.IsMatch(@"^[a-zA-Z]*$|^$"),
                message: "Recipient's Middle Initial may only contain 1 alpha character.",
                fields: new[] { RecipientToField(nameof(recipient.MiddleName)) });
            ValidateTrue(
                trueExpression: !recipient.Suffix.IsEmpty() && !recipient.Suffix.IsMatch(@"^[a-zA-Z0-9,.&'\- ]*$|^$"),
                message: "Recipient suffix may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
                fields: new[] { RecipientToField(nameof(recipient.Suffix)) });
            ValidateTrue(
                trueExpression: recipient.StreetAddress1.IsEmpty(),
                message: "This field is required.",
                fields: new[] { RecipientToField(nameof(recipient.StreetAddress1)) });
            ValidateTrue(
                trueExpression: recipient.Country.IsEmpty(),
                message: "This field is required.",
                fields: new[] { RecipientToField(nameof(recipient.Country)) });
            // Any non-empty country must be one of the listed two-letter codes; an empty one gets
            // only the required message.
            ValidateTrue(
                trueExpression: !recipient.Country.IsEmpty() && !recipient.Country.IsMatch(@"^(AF|AX|AL|AG|AQ|AN|AO|AV|AY|AC|AR|AM|AA|AT|AS|AU|AJ|BF|BA|FQ|BG|BB|BO|BE|BH|BN|BD|BT|BL|BK|BC|BV|BR|IO|VI|BX|BU|UV|BM|BY|CB|CM|CA|CV|CJ|CT|CD|CI|CH|KT|IP|CK|CO|CN|CF|CG|CW|CR|CS|IV|HR|CU|UC|CY|EZ|DA|DX|DJ|DO|DR|TT|EC|EG|ES|EK|ER|EN|ET|FK|FO|FM|FJ|FI|FR|FP|FS|GB|GA|GG|GM|GH|GI|GR|GL|GJ|GQ|GT|GK|GV|PU|GY|HA|HM|VT|HO|HK|HQ|HU|IC|IN|ID|IR|IZ|EI|IS|IT|JM|JN|JA|DQ|JE|JQ|JO|KZ|KE|KQ|KR|KN|KS|KV|KU|KG|LA|LG|LE|LT|LI|LY|LS|LH|LU|MC|MK|MA|MI|MY|MV|ML|MT|IM|RM|MR|MP|MF|MX|MQ|MD|MN|MG|MJ|MH|MO|MZ|WA|NR|BQ|NP|NL|NC|NZ|NU|NG|NI|NE|NF|CQ|NO|MU|OC|PK|PS|LQ|PM|PP|PF|PA|PE|RP|PC|PL|PO|RQ|QA|RO|RS|RW|TB|RN|WS|SM|TP|SA|SG|RI|SE|SL|SN|NN|LO|SI|BP|SO|SF|SX|SP|PG|CE|SH|SC|ST|SB|VC|SU|NS|SV|WZ|SW|SZ|SY|TW|TI|TZ|TH|TO|TL|TN|TD|TS|TU|TX|TK|TV|UG|UP|AE|UK|US|UY|UZ|NH|VE|VM|VQ|WQ|WF|WI|YM|ZA|ZI)$"),
                message: "Please enter a valid country code.",
                fields: new[] { RecipientToField(nameof(recipient.Country)) });
            // A state is required whatever the country is.
            ValidateTrue(
                trueExpression: recipient.State.IsEmpty(),
                message: "This field is required.",
                fields: new[] { RecipientToField(nameof(recipient.State)) });
            // The state list applies only when the country equals "US". For any other country, any
            // non-empty state passes.
            ValidateTrue(
                trueExpression: !recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.State.IsEmpty() && !recipient.State.IsMatch(@"^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"),
                message: "Please enter a valid state code.",
                fields: new[] { RecipientToField(nameof(recipient.State)) });
            ValidateTrue(
                trueExpression: recipient.City.IsEmpty(),
                message: "This field is required.",
                fields: new[] { RecipientToField(nameof(recipient.City)) });
            ValidateTrue(
                trueExpression: recipient.PostalCode.IsEmpty(),
                message: "This field is required.",
                fields: new[] { RecipientToField(nameof(recipient.PostalCode)) });
            // The ZIP pattern is checked only for "US" recipients. Elsewhere any non-empty postal
            // code is accepted.
            ValidateTrue(
                trueExpression: !recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.PostalCode.IsEmpty() && !recipient.PostalCode.IsMatch(@"^(\d{5})$|^(\d{9})$|^(\d{5})-(\d{4})$"),
                message: "Please enter a valid ZIP code.",
                fields: new[] { RecipientToField(nameof(recipient.PostalCode)) });
            ValidateTrue(
                trueExpression: !recipient.PhoneNumber.IsEmpty() && !recipient.PhoneNumber.IsMatch(@"^\(?\d{3}\)?-? *\d{3}-? *-?\d{4}$"),
                message: "Please enter a valid phone number.",
                fields: new[] { RecipientToField(nameof(recipient.PhoneNumber)) });
            ValidateTrue(
                trueExpression: !recipient.Email.IsEmpty() && !recipient.Email.IsMatch(@"^.+@[a-zA-Z0-9-]+\.[a-zA-Z0-9-.]+$"),
                message: "Please enter a valid email.",
                fields: new[] { RecipientToField(nameof(recipient.Email)) });
        }

        /// <summary>
        /// When the condition is true, adds one failed ValidatorResult per field name, all with the
        /// same message. With no field names it adds nothing. When the condition is false it
        /// records nothing.
        /// </summary>
        private void ValidateTrue(bool trueExpression, string message, params string[] fields)
        {
            if (trueExpression)
            {
                foreach (string field in fields)
                {
                    _formErrors.Add(new ValidatorResult(false, message, field));
                }
            }
        }

        /// <summary>
        /// Mirror of ValidateTrue: records failures when the condition is false.
        /// </summary>
        private void ValidateFalse(bool falseExpression, string message, params string[] fields)
        {
            if (!falseExpression)
            {
                foreach (string field in fields)
                {
                    _formErrors.Add(new ValidatorResult(false, message, field));
                }
            }
        }

        /// <summary>
        /// Emits one entry per property, named after the property with a trailing "#". Each entry
        /// is typed to match the property, and its value is read through the getter, so strings
        /// arrive already truncated. The two computed address lines come last.
        /// </summary>
        public List<FieldData> ToFieldData()
        {
            List<FieldData> fields = new List<FieldData>();

            
            fields.Add(new FieldDataBool { Name = "VOID_#", Value =  VOID_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_phone_#", Value =  CORPORATIONS_phone_ });
            fields.Add(new FieldDataBool { Name = "CORRECTED_#", Value =  CORRECTED_ });
            fields.Add(new FieldDataString { Name = "CREDITORS_telephone_number_#", Value =  CREDITORS_telephone_number_ });
            fields.Add(new FieldDataString { Name = "Account_number_#", Value =  Account_number_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_Name1_#", Value =  CORPORATIONS_Name1_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_state_#", Value =  CORPORATIONS_state_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_country_code_#", Value =  CORPORATIONS_country_code_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_ZIP_code_#", Value =  CORPORATIONS_ZIP_code_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_TIN_#", Value =  SHAREHOLDERS_TIN_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_Name1_#", Value =  SHAREHOLDERS_Name1_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_Name2_#", Value =  SHAREHOLDERS_Name2_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_city_#", Value =  SHAREHOLDERS_city_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_country_#", Value =  SHAREHOLDERS_country_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_ZIP_#", Value =  SHAREHOLDERS_ZIP_ });
            fields.Add(new FieldDataDate { Name = "Date_sale_exchange_#", Value =  Date_sale_exchange_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_TIN_#", Value =  CORPORATIONS_TIN_ });
            fields.Add(new FieldDataInt { Name = "No_shares_exchange_#", Value =  No_shares_exchange_ });
            fields.Add(new FieldDataString { Name = "Box5_#", Value =  Box5_ });
            fields.Add(new FieldDataString { Name = "Classes_stock_exchange_#", Value =  Classes_stock_exchange_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_Name2_#", Value =  CORPORATIONS_Name2_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_city_#", Value =  CORPORATIONS_city_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_address1_#", Value =  CORPORATIONS_address1_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_address2_#", Value =  CORPORATIONS_address2_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_address1_#", Value =  SHAREHOLDERS_address1_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_address2_#", Value =  SHAREHOLDERS_address2_ });
            fields.Add(new FieldDataDecimal { Name = "Aggregate_amount_#", Value =  Aggregate_amount_ });
            fields.Add(new FieldDataString { Name = "For_calendar_year_#", Value =  For_calendar_year_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_state_#", Value =  SHAREHOLDERS_state_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_phone_#", Value =  SHAREHOLDERS_phone_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_email_#", Value =  SHAREHOLDERS_email_ });
            fields.Add(new FieldDataString { Name = "CORPORATIONS_email_#", Value =  CORPORATIONS_email_ });

            // The composite lines are computed at export time, so they match the city, state, ZIP
            // and country entries above.
            fields.Add(new FieldDataString { Name = "CORPORATIONS_city_state_country_zip_#", Value =  CORPORATIONS_city_state_country_zip_ });
            fields.Add(new FieldDataString { Name = "SHAREHOLDERS_city_state_country_zip_#", Value = SHAREHOLDERS_city_state_country_zip_ });
            
            return fields;
        }

        /// <summary>
        /// Removes a leading underscore only when a digit follows it. For example, "_1099" becomes
        /// "1099", while "_A" and "_" come back unchanged. The value must not be null, because
        /// Length is read first.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            if(value.Length >= 2)
            {
                if(value[0] == '_' && char.IsDigit(value[1]))
                {
                    return value.Substring(1);
                }
            }
            return value;
        }

        
    }
}
