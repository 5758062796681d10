/*
 * Holds one 2021 long-term-care benefit form record, checks it and flattens it into named field
 * records. Each string property passes through Truncate on write and again on read, with a
 * per-field limit. Validate clears a shared error list and runs the payer and recipient checks
 * only when the object also implements the payer or recipient interface. It then groups the
 * collected failures into a JSON-like string inside a ValidationResult. ToFieldData reads every
 * property, including three combined address lines built by CityStateZipCountryFormatter, into
 * records whose names end in "#".
 */
using System;
using System.Collections.Generic;
using System.Linq;
using FireFormInterfaces;
using FireFormValidations;
using FireFormInterfaces.Forms2021;

namespace RalriTo.Forms2021
{
    /// <summary>
    /// The attributes attach metadata to the class: form year 2021, form type "1099-LTC", a
    /// data-object marker, and Form1099LTCDatabaseOperations as its data operation class.
    /// </summary>
    [FormYearAttribute(2021),
     FormType("1099-LTC"),
     DataObject,
     DataOperationClass(typeof(Form1099LTCDatabaseOperations))]
    public class Form1099LTC : ILongTermCareForm, IId, IFormValidation
    {
        /// <summary>
        /// An empty array, so StateFilingList yields an empty list for this form.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];
        /// <summary>
        /// Builds a new List from StateFiling on each call, so a caller that adds to the result
        /// does not change the shared static array.
        /// </summary>
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }

        #region IID Members
        /// <summary>
        /// Validate passes this key into the ValidationResult, so a result can be matched back to
        /// this record.
        /// </summary>
        public long Id { get; set; }
        #endregion IID Members

        #region Form Fields
        /// <summary>
        /// Backing field for the account number, holding the value after Truncate(20) on set; the
        /// other truncated string properties below follow the same pattern with their own limits.
        /// </summary>
        string _Account_number_;
        public string Account_number_
        {
            // Truncate is applied again on read, and the null-conditional operator returns null
            // for a null stored value instead of calling Truncate.
            get { return _Account_number_?.Truncate(20); }
            set { _Account_number_ = value?.Truncate(20); }
        }

        /// <summary>
        /// Two-character limit for the calendar year field, applied on both set and get.
        /// </summary>
        string _calendar_year_;
        public string calendar_year_
        {
            get { return _calendar_year_?.Truncate(2); }
            set { _calendar_year_ = value?.Truncate(2); }
        }

        public bool? Qualified_contract_ { get; set; }

        public decimal? Longterm_care_benefits_ { get; set; }

        public bool? Chronically_ill_ { get; set; }

        public bool? Terminally_ill_ { get; set; }

        /// <summary>
        /// The insured, payer and policyholder TIN fields share an 11-character limit.
        /// </summary>
        string _INSUREDS_TIN_;
        public string INSUREDS_TIN_
        {
            get { return _INSUREDS_TIN_?.Truncate(11); }
            set { _INSUREDS_TIN_ = value?.Truncate(11); }
        }

        public DateTime? Date_certified_ { get; set; }

        public bool? VOID_ { get; set; }

        public bool? CORRECTED_ { get; set; }

        string _PAYERS_address2_;
        public string PAYERS_address2_
        {
            get { return _PAYERS_address2_?.Truncate(40); }
            set { _PAYERS_address2_ = value?.Truncate(40); }
        }

        string _PAYERS_city_;
        public string PAYERS_city_
        {
            get { return _PAYERS_city_?.Truncate(40); }
            set { _PAYERS_city_ = value?.Truncate(40); }
        }

        /// <summary>
        /// Payer state and country code allow 2 characters, while the insured and policyholder
        /// state fields allow 23.
        /// </summary>
        string _PAYERS_state_;
        public string PAYERS_state_
        {
            get { return _PAYERS_state_?.Truncate(2); }
            set { _PAYERS_state_ = value?.Truncate(2); }
        }

        string _PAYERS_country_code_;
        public string PAYERS_country_code_
        {
            get { return _PAYERS_country_code_?.Truncate(2); }
            set { _PAYERS_country_code_ = value?.Truncate(2); }
        }

        string _PAYERS_postal_code_;
        public string PAYERS_postal_code_
        {
            get { return _PAYERS_postal_code_?.Truncate(15); }
            set { _PAYERS_postal_code_ = value?.Truncate(15); }
        }

        string _PAYERS_telephone_no_;
        public string PAYERS_telephone_no_
        {
            get { return _PAYERS_telephone_no_?.Truncate(15); }
            set { _PAYERS_telephone_no_ = value?.Truncate(15); }
        }

        string _PAYERS_TIN_;
        public string PAYERS_TIN_
        {
            get { return _PAYERS_TIN_?.Truncate(11); }
            set { _PAYERS_TIN_ = value?.Truncate(11); }
        }

        string _PAYERS_Name1_;
        public string PAYERS_Name1_
        {
            get { return _PAYERS_Name1_?.Truncate(40); }
            set { _PAYERS_Name1_ = value?.Truncate(40); }
        }

        string _PAYERS_Name2_;
        public string PAYERS_Name2_
        {
            get { return _PAYERS_Name2_?.Truncate(40); }
            set { _PAYERS_Name2_ = value?.Truncate(40); }
        }

        string _PAYERS_address1_;
        public string PAYERS_address1_
        {
            get { return _PAYERS_address1_?.Truncate(40); }
            set { _PAYERS_address1_ = value?.Truncate(40); }
        }

        public decimal? Accelerated_death_benefits_ { get; set; }

        /// <summary>
        /// ToFieldData turns this enum value into text through ToString and StripLeadingUnderscore,
        /// and it emits an empty string for the member named NoSelection.
        /// </summary>
        public e_1099_LTCType_Payments_ Type_Payments_ { get; set; }

        string _INSUREDS_Street_address_;
        public string INSUREDS_Street_address_
        {
            get { return _INSUREDS_Street_address_?.Truncate(40); }
            set { _INSUREDS_Street_address_ = value?.Truncate(40); }
        }

        string _INSUREDS_name_;
        public string INSUREDS_name_
        {
            get { return _INSUREDS_name_?.Truncate(40); }
            set { _INSUREDS_name_ = value?.Truncate(40); }
        }

        string _INSUREDS_state_;
        public string INSUREDS_state_
        {
            get { return _INSUREDS_state_?.Truncate(23); }
            set { _INSUREDS_state_ = value?.Truncate(23); }
        }

        string _INSUREDS_country_;
        public string INSUREDS_country_
        {
            get { return _INSUREDS_country_?.Truncate(2); }
            set { _INSUREDS_country_ = value?.Truncate(2); }
        }

        string _INSUREDS_postal_code_;
        public string INSUREDS_postal_code_
        {
            get { return _INSUREDS_postal_code_?.Truncate(10); }
            set { _INSUREDS_postal_code_ = value?.Truncate(10); }
        }

        string _INSUREDS_city_;
        public string INSUREDS_city_
        {
            get { return _INSUREDS_city_?.Truncate(40); }
            set { _INSUREDS_city_ = value?.Truncate(40); }
        }

        /// <summary>
        /// Payer and policyholder email allow 250 characters, the longest limit in this class.
        /// </summary>
        string _PAYERS_email_;
        public string PAYERS_email_
        {
            get { return _PAYERS_email_?.Truncate(250); }
            set { _PAYERS_email_ = value?.Truncate(250); }
        }

        string _POLICYHOLDERS_name1_;
        public string POLICYHOLDERS_name1_
        {
            get { return _POLICYHOLDERS_name1_?.Truncate(40); }
            set { _POLICYHOLDERS_name1_ = value?.Truncate(40); }
        }

        string _POLICYHOLDERS_TIN_;
        public string POLICYHOLDERS_TIN_
        {
            get { return _POLICYHOLDERS_TIN_?.Truncate(11); }
            set { _POLICYHOLDERS_TIN_ = value?.Truncate(11); }
        }

        string _POLICYHOLDERS_name2_;
        public string POLICYHOLDERS_name2_
        {
            get { return _POLICYHOLDERS_name2_?.Truncate(40); }
            set { _POLICYHOLDERS_name2_ = value?.Truncate(40); }
        }

        string _POLICYHOLDERS_address1_;
        public string POLICYHOLDERS_address1_
        {
            get { return _POLICYHOLDERS_address1_?.Truncate(40); }
            set { _POLICYHOLDERS_address1_ = value?.Truncate(40); }
        }

        string _POLICYHOLDERS_address2_;
        public string POLICYHOLDERS_address2_
        {
            get { return _POLICYHOLDERS_address2_?.Truncate(40); }
            set { _POLICYHOLDERS_address2_ = value?.Truncate(40); }
        }

        string _POLICYHOLDERS_city_;
        public string POLICYHOLDERS_city_
        {
            get { return _POLICYHOLDERS_city_?.Truncate(40); }
            set { _POLICYHOLDERS_city_ = value?.Truncate(40); }
        }

        string _POLICYHOLDERS_state_;
        public string POLICYHOLDERS_state_
        {
            get { return _POLICYHOLDERS_state_?.Truncate(23); }
            set { _POLICYHOLDERS_state_ = value?.Truncate(23); }
        }

        string _POLICYHOLDERS_country_;
        public string POLICYHOLDERS_country_
        {
            get { return _POLICYHOLDERS_country_?.Truncate(2); }
            set { _POLICYHOLDERS_country_ = value?.Truncate(2); }
        }

        string _POLICYHOLDERS_postal_code_;
        public string POLICYHOLDERS_postal_code_
        {
            get { return _POLICYHOLDERS_postal_code_?.Truncate(15); }
            set { _POLICYHOLDERS_postal_code_ = value?.Truncate(15); }
        }

        string _POLICYHOLDERS_email_;
        public string POLICYHOLDERS_email_
        {
            get { return _POLICYHOLDERS_email_?.Truncate(250); }
            set { _POLICYHOLDERS_email_ = value?.Truncate(250); }
        }

        string _POLICYHOLDERS_phone_;
        public string POLICYHOLDERS_phone_
        {
            get { return _POLICYHOLDERS_phone_?.Truncate(15); }
            set { _POLICYHOLDERS_phone_ = value?.Truncate(15); }
        }
        #endregion Form Fields

        #region Computed Fields
        /// <summary>
        /// Recomputed on every read from the truncating getters, so it always reflects the current
        /// payer city, state, postal code and country code; nothing is cached.
        /// </summary>
        public string PAYERS_city_state_country_zip_
        {
            get
            {
                // Only the payer line takes its country from PAYERS_country_code_; the
                // policyholder and insured lines read fields named _country_.
                return new CityStateZipCountryFormatter
                {
                    City = PAYERS_city_,
                    State = PAYERS_state_,
                    Zip = PAYERS_postal_code_,
                    Country = PAYERS_country_code_
                }.Format();
            }
        }

        /// <summary>
        /// Same formatter as the payer line, fed from the four policyholder fields and recomputed
        /// on each read.
        /// </summary>
        public string POLICYHOLDERS_city_state_country_zip_
        {
            get
            {
                return new CityStateZipCountryFormatter
                {
                    City = POLICYHOLDERS_city_,
                    State = POLICYHOLDERS_state_,
                    Zip = POLICYHOLDERS_postal_code_,
                    Country = POLICYHOLDERS_country_
                }.Format();
            }
        }

        /// <summary>
        /// Insured address line from the four INSUREDS_ fields; ToFieldData emits it as the last
        /// entry.
        /// </summary>
        public string INSURED_city_state_country_zip_
        {
            get
            {
                return new CityStateZipCountryFormatter
                {
                    City = INSUREDS_city_,
                    State = INSUREDS_state_,
                    Zip = INSUREDS_postal_code_,
                    Country = INSUREDS_country_
                }.Format();
            }
        }


        #endregion Computed Fields

        #region Validator
        /// <summary>
        /// Shared state for validation: Validate clears it first, the payer and recipient checks
        /// append to it through ValidateTrue, and Validate then reads it to build the result.
        /// </summary>
        List<ValidatorResult> _formErrors = new List<ValidatorResult>();
        /// <summary>
        /// Validate sets isPayerValid to false only when a failing field key is found in this set;
        /// in this class Validate only reads it.
        /// </summary>
        HashSet<string> _payerFields = new HashSet<string>();
        /// <summary>
        /// Counterpart of _payerFields that drives the isRecipientValid flag in Validate.
        /// </summary>
        HashSet<string> _recipientFields = new HashSet<string>();

        /// <summary>
        /// Returns "" for every input, and that value becomes the Field key for each payer error,
        /// so all payer failures fall into one group in Validate.
        /// </summary>
        private string PayerToField(string payerFieldName)
        {
            return "";
        }
        /// <summary>
        /// Returns "" for every input, giving recipient errors the same key as payer errors.
        /// </summary>
        private string RecipientToField(string recipientFieldName)
        {
            return "";
        }

        /// <summary>
        /// Runs in a fixed order: clear, payer checks, recipient checks, form checks, then
        /// grouping. The output holds one "key":"messages" pair per failing field key. The
        /// isPayerValid and isRecipientValid flags follow when set, and a "form" entry with every
        /// distinct message comes last.
        /// </summary>
        public ValidationResult Validate()
        {
            // Reset error list
            _formErrors.Clear();
            // A pattern match on the runtime object; the class declaration does not itself list
            // IFireFormPayer, so these checks run only if an implemented interface or subclass
            // supplies it.
            if(this is IFireFormPayer payer)
            {
                PayerValidation(payer);
            }
            if (this is IFireFormRecipient recipient)
            {
                RecipientValidation(recipient);
            }
            FormValidation();
            bool isValid = true;
            bool isPayerValid = true;
            bool isRecipientValid = true;
            List<string> errorJsons = new List<string>();
            HashSet<string> uniqueErrors = new HashSet<string>();
            // Keeps only failed results and groups them by Field; LINQ to Objects GroupBy yields
            // groups in the order each key first appears.
            var errors = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
            foreach (var field in errors)
            {
                isValid = false;
                List<string> messages = new List<string>();
                // Distinct relies on ValidatorResult equality; the Contains test below still keeps
                // each message text once per field when equal-text results are not equal objects.
                foreach(var v in field.validators.Distinct())
                {
                    if(!messages.Contains(v.Message))
                    {
                        messages.Add(v.Message);
                    }
                    // Collects messages across all fields, so "This field is required." raised for
                    // several fields appears only once in the "form" entry.
                    uniqueErrors.Add(v.Message);
                }
                // Two failures on one key give, for example, "This field is required.|Please enter
                // a valid ZIP code.".
                var message = string.Join("|", messages);
                if (_payerFields.Contains( field.field)){
                    isPayerValid = false;
                }
                if (_recipientFields.Contains( field.field)){
                    isRecipientValid = false;
                }
                // The field key and the joined messages are placed between quotes as they are,
                // without escaping.
                errorJsons.Add(string.Format("\"{0}\":\"{1}\"", field.field, message));
            }
            // The flags are appended only after every field entry has been written, so they follow
            // the field pairs in the output.
            if(!isPayerValid) {
                errorJsons.Add(string.Format("\"{0}\":\"{1}\"", "isPayerValid", "false"));
            }
            if(!isRecipientValid) {
                errorJsons.Add(string.Format("\"{0}\":\"{1}\"", "isRecipientValid", "false"));
            }
            var formErr = string.Join("|", uniqueErrors);
            // Added only when at least one failure exists, because uniqueErrors is otherwise empty
            // and the joined string has length 0.
            if(formErr.Length > 0) { errorJsons.Add(string.Format("\"{0}\":\"{1}\"", "form", formErr)); }
            // With no failures the result is "{  }" (two spaces) and isValid stays true; a single
            // required failure keyed X gives { "X":"This field is required.", "form":"This field
            // is required." }.
            var errJson = "{ " + string.Join(", ", errorJsons.ToArray()) + " }";
            return new ValidationResult(Id, isValid, errJson);
        }

        private void FormValidation()
        { 
        }

        #region Payer Validations
        /// <summary>
        /// Checks come in pairs: an emptiness test gives the required message, and the format test
        /// is guarded by !IsEmpty, so an empty value gets only the required message.
        /// </summary>
        private void PayerValidation(IFireFormPayer payer)
        {
            ValidateTrue(payer.TinNumber.IsEmpty(), "This field is required.",PayerToField(nameof(payer.TinNumber)));
            ValidateTrue(payer.Name.IsEmpty(),"This field is required.", PayerToField(nameof(payer.Name)));
            // Letters, digits, comma, period, ampersand, apostrophe, hyphen and space are allowed;
            // "A & B Co." passes, and "Name#1" fails on the #.
            ValidateTrue(!payer.Name.IsEmpty() && !payer.Name.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"),
                "Payer name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", 
                PayerToField(nameof(payer.Name)));
            ValidateTrue(payer.StreetAddress.IsEmpty(), "This field is required.", PayerToField(nameof(payer.StreetAddress)));
            ValidateTrue(payer.Country.IsEmpty(), "This field is required.", PayerToField(nameof(payer.Country)));
            // The payer country must be exactly "US"; any other non-empty code fails.
            ValidateTrue(!payer.Country.IsEmpty() && !payer.Country.IsMatch("^(US)$"),
                "Only US is accepted for Payer country.", 
                PayerToField(nameof(payer.Country)));
            ValidateTrue(payer.State.IsEmpty(), "This field is required.", PayerToField(nameof(payer.State)));
            // The state must be one of the two-letter codes in this fixed list; the recipient
            // check below uses the same list.
            ValidateTrue(!payer.State.IsEmpty() && !payer.State.IsMatch("^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"),
                "Please enter a valid state code.", 
                PayerToField(nameof(payer.State)));
            ValidateTrue(payer.City.IsEmpty(), "This field is required.", PayerToField(nameof(payer.City)));
            ValidateTrue(payer.PostalCode.IsEmpty(), "This field is required.", PayerToField(nameof(payer.PostalCode)));
            // Accepts 5 digits, 9 digits, or 5 digits, a hyphen and 4 digits: "12345", "123456789"
            // and "12345-6789" pass, while "1234" and "12345 6789" fail.
            ValidateTrue(!payer.PostalCode.IsEmpty() && !payer.PostalCode.IsMatch("^(\\d{5})$|^(\\d{9})$|^(\\d{5})-(\\d{4})$"),
                "Please enter a valid ZIP code.", 
                PayerToField(nameof(payer.PostalCode)));
            // The phone number is optional, and only its format is checked; "(555) 123-4567" and
            // "5551234567" both match, because the parentheses, hyphens and spaces are optional.
            ValidateTrue(!payer.PhoneNumber.IsEmpty() && !payer.PhoneNumber.IsMatch("^\\(?\\d{3}\\)?-? *\\d{3}-? *-?\\d{4}$"),
                "Please enter a valid phone number.", 
                PayerToField(nameof(payer.PhoneNumber)));
            ValidateTrue(!payer.Email.IsEmpty() && !payer.Email.IsMatch("^.+@[a-zA-Z0-9-]+\\.[a-zA-Z0-9-.]+$"),
                "Please enter a valid email.", 
                PayerToField(nameof(payer.Email)));
        }
        #endregion

        #region Recipient Validations
        /// <summary>
        /// Follows the same required-then-format pairing as the payer checks, but the country and
        /// US-only rules differ.
        /// </summary>
        private void RecipientValidation(IFireFormRecipient recipient)
        {
            // The recipient TIN is required except when the object also implements IForm1095B.
            if(!(this is IForm1095B)) { 
                ValidateTrue(recipient.TinNumber.IsEmpty(), "This field is required.", RecipientToField(nameof(recipient.TinNumber)));
            }
            // The first name is optional and only format-checked, while the last name below is
            // both required and format-checked.
            ValidateTrue(!recipient.FirstName.IsEmpty() && !recipient.FirstName.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"),
                "Recipient first name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", 
                RecipientToField(nameof(recipient.FirstName)));
            ValidateTrue(recipient.LastName.IsEmpty(), "This field is required.",RecipientToField(nameof(recipient.LastName)));
            ValidateTrue(!recipient.LastName.IsEmpty() && !recipient.LastName.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"),
                "Recipient last name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", 
                RecipientToField(nameof(recipient.LastName)));
            // The pattern accepts only letters; digits, spaces and punctuation fail.
            ValidateTrue(!recipient.MiddleName.IsEmpty() && !recipient.MiddleName.IsMatch("^[a-zA-Z]*$|^$"),
                "Recipient's Middle Initial may only contain 1 alpha character.", RecipientToField(nameof(recipient.MiddleName)));
            ValidateTrue(!recipient.Suffix.IsEmpty() && !recipient.Suffix.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"),
                "Recipient suffix may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", 
                RecipientToField(nameof(recipient.Suffix)));
            ValidateTrue(recipient.StreetAddress1.IsEmpty(), "This field is required.", RecipientToField(nameof(recipient.StreetAddress1)));
            ValidateTrue(recipient.Country.IsEmpty(), "This field is required.", RecipientToField(nameof(recipient.Country)));
            // The recipient country is checked against this longer list of two-letter codes,
            // whereas the payer accepts only "US".
            ValidateTrue(!recipient.Country.IsEmpty() && !recipient.Country.IsMatch("^(AF|AX|AL|AG|AQ|AN|AO|AV|AY|AC|AR|AM|AA|AT|AS|AU|AJ|BF|BA|FQ|BG|BB|BO|BE|BH|BN|BD|BT|BL|BK|BC|BV|BR|IO|VI|BX|BU|UV|BM|BY|CB|CM|CA|CV|CJ|CT|CD|CI|CH|KT|IP|CK|CO|CN|CF|CG|CW|CR|CS|IV|HR|CU|UC|CY|EZ|DA|DX|DJ|DO|DR|TT|EC|EG|ES|EK|ER|EN|ET|FK|FO|FM|FJ|FI|FR|FP|FS|GB|GA|GG|GM|GH|GI|GR|GL|GJ|GQ|GT|GK|GV|PU|GY|HA|HM|VT|HO|HK|HQ|HU|IC|IN|ID|IR|IZ|EI|IS|IT|JM|JN|JA|DQ|JE|JQ|JO|KZ|KE|KQ|KR|KN|KS|KV|KU|KG|LA|LG|LE|LT|LI|LY|LS|LH|LU|MC|MK|MA|MI|MY|MV|ML|MT|IM|RM|MR|MP|MF|MX|MQ|MD|MN|MG|MJ|MH|MO|MZ|WA|NR|BQ|NP|NL|NC|NZ|NU|NG|NI|NE|NF|CQ|NO|MU|OC|PK|PS|LQ|PM|PP|PF|PA|PE|RP|PC|PL|PO|RQ|QA|RO|RS|RW|TB|RN|WS|SM|TP|SA|SG|RI|SE|SL|SN|NN|LO|SI|BP|SO|SF|SX|SP|PG|CE|SH|SC|ST|SB|VC|SU|NS|SV|WZ|SW|SZ|SY|TW|TI|TZ|TH|TO|TL|TN|TD|TS|TU|TX|TK|TV|UG|UP|AE|UK|US|UY|UZ|NH|VE|VM|VQ|WQ|WF|WI|YM|ZA|ZI)$"),
                "Please enter a valid country code.", RecipientToField(nameof(recipient.Country)));
            ValidateTrue(recipient.State.IsEmpty(), "This field is required.", RecipientToField(nameof(recipient.State)));
            // The state is always required, but its code is checked only when Country equals "US",
            // so a non-US recipient may give any non-empty state text.
            ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.State.IsEmpty() && !recipient.State.IsMatch("^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"),
                "Please enter a valid state code.", RecipientToField(nameof(recipient.State)));
            ValidateTrue(recipient.City.IsEmpty(), "This field is required.", RecipientToField(nameof(recipient.City)));
            ValidateTrue(recipient.PostalCode.IsEmpty(), "This field is required.", RecipientToField(nameof(recipient.PostalCode)));
            // The ZIP pattern is likewise applied only to US recipients; other countries need only
            // a non-empty postal code.
            ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.PostalCode.IsEmpty() && !recipient.PostalCode.IsMatch("^(\\d{5})$|^(\\d{9})$|^(\\d{5})-(\\d{4})$"),  "Please enter a valid ZIP code.", RecipientToField(nameof(recipient.PostalCode)));
            // Phone and email are optional and use the same patterns as the payer checks.
            ValidateTrue(!recipient.PhoneNumber.IsEmpty() && !recipient.PhoneNumber.IsMatch("^\\(?\\d{3}\\)?-? *\\d{3}-? *-?\\d{4}$"), "Please enter a valid phone number.", RecipientToField(nameof(recipient.PhoneNumber)));
            ValidateTrue(!recipient.Email.IsEmpty() && !recipient.Email.IsMatch("^.+@[a-zA-Z0-9-]+\\.[a-zA-Z0-9-.]+$"), "Please enter a valid email.", RecipientToField(nameof(recipient.Email)));
        }

        #endregion

        /// <summary>
        /// Records one failed ValidatorResult per given field name when the condition is true; if
        /// no names are passed, nothing is recorded even on failure. Every call here passes exactly
        /// one name.
        /// </summary>
        private void ValidateTrue(bool trueExpression, string message, params string[] fields)
        {
            if (trueExpression)
            {
                foreach (var field in fields)
                {
                    _formErrors.Add(new ValidatorResult(false, message, field));
                }
            }
        }

        /// <summary>
        /// The inverse of ValidateTrue: it records failures when the condition is false.
        /// </summary>
        private void ValidateFalse(bool falseExpression, string message, params string[] fields)
        {
            if (!falseExpression)
            {
                foreach (var field in fields)
                { 
                    _formErrors.Add(new ValidatorResult(false, message, field));
                }   
            }
        }
        #endregion


        /// <summary>
        /// Emits one entry per property in a fixed order, using typed records for string, bool,
        /// decimal and date values, named as the property plus "#". Values are read through the
        /// getters, so strings arrive truncated and nulls pass through.
        /// </summary>
        public List<LanviLor.FieldData> ToFieldData()
        {
            List<LanviLor.FieldData> fd = new List<LanviLor.FieldData>();
            fd.Add(new LanviLor.FieldDataString { Name = "Account_number_#", Value = Account_number_ });
            fd.Add(new LanviLor.FieldDataString { Name = "calendar_year_#", Value = calendar_year_ });
            fd.Add(new LanviLor.FieldDataBool { Name = "Qualified_contract_#", Value = Qualified_contract_ });
            fd.Add(new LanviLor.FieldDataDecimal { Name = "Longterm_care_benefits_#", Value = Longterm_care_benefits_ });
            fd.Add(new LanviLor.FieldDataBool { Name = "Chronically_ill_#", Value = Chronically_ill_ });
            fd.Add(new LanviLor.FieldDataBool { Name = "Terminally_ill_#", Value = Terminally_ill_ });
            fd.Add(new LanviLor.FieldDataString { Name = "INSUREDS_TIN_#", Value = INSUREDS_TIN_ });
            fd.Add(new LanviLor.FieldDataDate { Name = "Date_certified_#", Value = Date_certified_ });
            fd.Add(new LanviLor.FieldDataBool { Name = "VOID_#", Value = VOID_ });
            fd.Add(new LanviLor.FieldDataBool { Name = "CORRECTED_#", Value = CORRECTED_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_address2_#", Value = PAYERS_address2_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_city_#", Value = PAYERS_city_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_state_#", Value = PAYERS_state_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_country_code_#", Value = PAYERS_country_code_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_postal_code_#", Value = PAYERS_postal_code_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_telephone_no_#", Value = PAYERS_telephone_no_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_TIN_#", Value = PAYERS_TIN_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_Name1_#", Value = PAYERS_Name1_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_Name2_#", Value = PAYERS_Name2_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_address1_#", Value = PAYERS_address1_ });
            fd.Add(new LanviLor.FieldDataDecimal { Name = "Accelerated_death_benefits_#", Value = Accelerated_death_benefits_ });
            // ToString gives the enum member name, and StripLeadingUnderscore turns a name such as
            // "_1" into "1"; a member whose stripped name is NoSelection is sent as an empty
            // string.
            if (StripLeadingUnderscore(Type_Payments_.ToString()).Equals("NoSelection"))
            {
                fd.Add(new LanviLor.FieldDataString { Name = "Type_Payments_#", Value = "" });
            }
            else
            {
                fd.Add(new LanviLor.FieldDataString { Name = "Type_Payments_#", Value = StripLeadingUnderscore(Type_Payments_.ToString()) });
            }
            fd.Add(new LanviLor.FieldDataString { Name = "INSUREDS_Street_address_#", Value = INSUREDS_Street_address_ });
            fd.Add(new LanviLor.FieldDataString { Name = "INSUREDS_name_#", Value = INSUREDS_name_ });
            fd.Add(new LanviLor.FieldDataString { Name = "INSUREDS_state_#", Value = INSUREDS_state_ });
            fd.Add(new LanviLor.FieldDataString { Name = "INSUREDS_country_#", Value = INSUREDS_country_ });
            fd.Add(new LanviLor.FieldDataString { Name = "INSUREDS_postal_code_#", Value = INSUREDS_postal_code_ });
            fd.Add(new LanviLor.FieldDataString { Name = "INSUREDS_city_#", Value = INSUREDS_city_ });
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_email_#", Value = PAYERS_email_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_name1_#", Value = POLICYHOLDERS_name1_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_TIN_#", Value = POLICYHOLDERS_TIN_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_name2_#", Value = POLICYHOLDERS_name2_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_address1_#", Value = POLICYHOLDERS_address1_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_address2_#", Value = POLICYHOLDERS_address2_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_city_#", Value = POLICYHOLDERS_city_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_state_#", Value = POLICYHOLDERS_state_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_country_#", Value = POLICYHOLDERS_country_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_postal_code_#", Value = POLICYHOLDERS_postal_code_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_email_#", Value = POLICYHOLDERS_email_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_phone_#", Value = POLICYHOLDERS_phone_ });
            // The three combined address lines come last and are recomputed here from the current
            // field values.
            fd.Add(new LanviLor.FieldDataString { Name = "PAYERS_city_state_country_zip_#", Value = PAYERS_city_state_country_zip_ });
            fd.Add(new LanviLor.FieldDataString { Name = "POLICYHOLDERS_city_state_country_zip_#", Value = POLICYHOLDERS_city_state_country_zip_ });
            fd.Add(new LanviLor.FieldDataString { Name = "INSURED_city_state_country_zip_#", Value = INSURED_city_state_country_zip_ });
            return fd;
        }

        /// <summary>
        /// Removes a leading underscore only when a digit follows it: "_3" becomes "3", while "_X",
        /// "_" and "Abc" come back unchanged.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            // The length check makes sure value[1] exists, so a one-character string returns as it
            // is.
            if (value.Length >= 2)
            {
                if (value[0] == '_' && Char.IsDigit(value[1]))
                {
                    return value.Substring(1);
                }
            }
            return value;
        }
    }
}
