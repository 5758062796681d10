/*
 * Models one 2021 1099-OID form as a flat set of nullable string, bool and decimal properties,
 * where each stored string property passes its value through Truncate with a fixed limit on both
 * write and read. Validate clears the shared error list and runs payer and recipient checks only
 * when the instance also implements the matching interface. It then groups the failing results by
 * field name into one JSON-like string and wraps it in a ValidationResult. ToFieldData reads every
 * property through its getter and emits one FieldData entry per PDF field name, including two
 * address lines that CityStateZipCountryFormatter builds on demand. Errors live in instance state,
 * so the results of one Validate call are dropped at the start of the next.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using LanviLor;
using FireFormValidations;

namespace RalriTo.Forms2021
{
    /// <summary>
    /// Tagged as the 2021 "1099-OID" form and tied to _1099_OID_DatabaseOperations through
    /// DataOperationClass; Validate reaches its payer and recipient checks only through runtime
    /// casts to IFireFormPayer and IFireFormRecipient.
    /// </summary>
    [FormYear(2021)]
    [FormType("1099-OID")]
    [DataObject()]
    [DataOperationClass(typeof(_1099_OID_DatabaseOperations))]
    public class _1099_OID : I_1099_OID, IId, IFormValidation
    {
        /// <summary>
        /// Backing fields for the string properties: each setter stores the value after Truncate
        /// with that property's limit, and the getter applies the same limit again on read; a null
        /// assignment stays null through the ?. operator.
        /// </summary>
        private string? _calendar_year_;       
        private string? _PAYERS_phone_;
        private string? _PAYERS_name1_;
        private string? _PAYERS_city_;
        private string? _PAYERS_state_;
        private string? _PAYERS_country_;
        private string? _PAYERS_postal_code_;
        private string? _PAYERS_telephone_number_;
        private string? _PAYERS_TIN_;
        private string? _RECIPIENTS_TIN_;
        private string? _RECIPIENTS_name1_;
        private string? _RECIPIENTS_name2_;
        private string? _RECIPIENTS_address2_;
        private string? _RECIPIENTS_address1_;
        private string? _RECIPIENTS_city_;
        private string? _RECIPIENTS_state_;
        private string? _RECIPIENTS_country_;
        private string? _RECIPIENTS_ZIP_;
        private string? _Account_number_;
        private string? _State_identification_b_;
        private string? _State_identification_a_;
        private string? _State_a2_;
        private string? _State_b2_;
        private string? _Description_;
        
        private string? _PAYERS_email_;
        private string? _RECIPIENTS_email_;
        private string? _RECIPIENTS_phone_;
        
        private string? _PAYERS_street_address1_;
        private string? _PAYERS_street_address2_;

        /// <summary>
        /// Returns a new List built from the static StateFiling array, so a caller that adds or
        /// removes items changes only its own copy; because the array is declared empty, the result
        /// is an empty list.
        /// </summary>
        public List<string> StateFilingList() {
            return new List<string>(StateFiling);
        }
        
        /// <summary>
        /// Holds the ValidatorResult entries of a single Validate run; Validate clears it first,
        /// and the payer, recipient and form passes append to it through ValidateTrue or
        /// ValidateFalse.
        /// </summary>
        private List<ValidatorResult> _formErrors = new List<ValidatorResult>();
        /// <summary>
        /// Field names that count as payer fields: any failing field found here makes Validate add
        /// an isPayerValid false entry, and _recipientFields plays the same role for
        /// isRecipientValid.
        /// </summary>
        private HashSet<string> _payerFields = new HashSet<string>();
        private HashSet<string> _recipientFields = new HashSet<string>();
        
        public _1099_OID()
        {
            
        }

        /// <summary>
        /// Record key; Validate passes it into the ValidationResult so that the caller can match
        /// the outcome to this form.
        /// </summary>
        public long Id { get; set; }

        public bool? VOID_ { get; set; }
        /// <summary>
        /// Truncate limit 2 on both set and get, the same limit used by the state and country codes
        /// below.
        /// </summary>
        public string? calendar_year_
        {
            get => _calendar_year_?.Truncate(2);
            set => _calendar_year_ = value?.Truncate(2);
        }
        
        /// <summary>
        /// Limit 15 here and on PAYERS_telephone_number_; the recipient phone further down uses 14.
        /// </summary>
        public string? PAYERS_phone_
        {
            get => _PAYERS_phone_?.Truncate(15);
            set => _PAYERS_phone_ = value?.Truncate(15);
        }

        public bool? CORRECTED_ { get; set; }
        public string? PAYERS_name1_
        {
            get => _PAYERS_name1_?.Truncate(40);
            set => _PAYERS_name1_ = value?.Truncate(40);
        }

        public string? PAYERS_city_
        {
            get => _PAYERS_city_?.Truncate(40);
            set => _PAYERS_city_ = value?.Truncate(40);
        }

        public string? PAYERS_state_
        {
            get => _PAYERS_state_?.Truncate(2);
            set => _PAYERS_state_ = value?.Truncate(2);
        }

        public string? PAYERS_country_
        {
            get => _PAYERS_country_?.Truncate(2);
            set => _PAYERS_country_ = value?.Truncate(2);
        }

        public string? PAYERS_postal_code_
        {
            get => _PAYERS_postal_code_?.Truncate(15);
            set => _PAYERS_postal_code_ = value?.Truncate(15);
        }

        public string? PAYERS_telephone_number_
        {
            get => _PAYERS_telephone_number_?.Truncate(15);
            set => _PAYERS_telephone_number_ = value?.Truncate(15);
        }

        public string? PAYERS_TIN_
        {
            get => _PAYERS_TIN_?.Truncate(11);
            set => _PAYERS_TIN_ = value?.Truncate(11);
        }

        public string? RECIPIENTS_TIN_
        {
            get => _RECIPIENTS_TIN_?.Truncate(11);
            set => _RECIPIENTS_TIN_ = value?.Truncate(11);
        }

        public string? RECIPIENTS_name1_
        {
            get => _RECIPIENTS_name1_?.Truncate(40);
            set => _RECIPIENTS_name1_ = value?.Truncate(40);
        }

        public string? RECIPIENTS_name2_
        {
            get => _RECIPIENTS_name2_?.Truncate(40);
            set => _RECIPIENTS_name2_ = value?.Truncate(40);
        }

        public string? RECIPIENTS_address2_
        {
            get => _RECIPIENTS_address2_?.Truncate(40);
            set => _RECIPIENTS_address2_ = value?.Truncate(40);
        }

        public string? RECIPIENTS_address1_
        {
            get => _RECIPIENTS_address1_?.Truncate(40);
            set => _RECIPIENTS_address1_ = value?.Truncate(40);
        }

        public string? RECIPIENTS_city_
        {
            get => _RECIPIENTS_city_?.Truncate(40);
            set => _RECIPIENTS_city_ = value?.Truncate(40);
        }

        /// <summary>
        /// Truncate limit here is 23, unlike the 2 used by PAYERS_state_.
        /// </summary>
        public string? RECIPIENTS_state_
        {
            get => _RECIPIENTS_state_?.Truncate(23);
            set => _RECIPIENTS_state_ = value?.Truncate(23);
        }

        public string? RECIPIENTS_country_
        {
            get => _RECIPIENTS_country_?.Truncate(2);
            set => _RECIPIENTS_country_ = value?.Truncate(2);
        }

        public string? RECIPIENTS_ZIP_
        {
            get => _RECIPIENTS_ZIP_?.Truncate(15);
            set => _RECIPIENTS_ZIP_ = value?.Truncate(15);
        }

        public string? Account_number_
        {
            get => _Account_number_?.Truncate(20);
            set => _Account_number_ = value?.Truncate(20);
        }

        /// <summary>
        /// Nullable checkboxes; ToFieldData writes them as FieldDataBool, so an unset value reaches
        /// the PDF data as null rather than false.
        /// </summary>
        public bool? FATCA_filiing_requirement_ { get; set; }
        public bool? _2nd_TIN_not_ { get; set; }
        public string? State_identification_b_
        {
            get => _State_identification_b_?.Truncate(20);
            set => _State_identification_b_ = value?.Truncate(20);
        }

        public string? State_identification_a_
        {
            get => _State_identification_a_?.Truncate(20);
            set => _State_identification_a_ = value?.Truncate(20);
        }

        /// <summary>
        /// Amount boxes are nullable decimals with no truncation or range check in this class;
        /// ToFieldData emits each one as FieldDataDecimal with the value exactly as stored.
        /// </summary>
        public decimal? State_tax_withheld_a_ { get; set; }
        public decimal? State_tax_withheld_b_ { get; set; }
        public decimal? Issue_discount_ { get; set; }
        public decimal? periodic_interest_ { get; set; }
        public decimal? Fed_incometax_withheld_ { get; set; }
        public decimal? early_withdrawal_penalty_ { get; set; }
        public decimal? Acquisition_premium_ { get; set; }
        public decimal? Market_discount_ { get; set; }
        public decimal? Discount_USTreasury_obligations_ { get; set; }
        public decimal? Investment_expenses_ { get; set; }
        public decimal? Bond_premium_ { get; set; }
        public decimal? Tax_exempt_OID_ { get; set; }
        public string? State_a2_
        {
            get => _State_a2_?.Truncate(2);
            set => _State_a2_ = value?.Truncate(2);
        }

        public string? State_b2_
        {
            get => _State_b2_?.Truncate(2);
            set => _State_b2_ = value?.Truncate(2);
        }

        /// <summary>
        /// Longest text limit among the box fields, 80, apart from the 250 used by the email
        /// properties.
        /// </summary>
        public string? Description_
        {
            get => _Description_?.Truncate(80);
            set => _Description_ = value?.Truncate(80);
        }
        
        /// <summary>
        /// Read-only and rebuilt on every access: a new CityStateZipCountryFormatter is filled from
        /// the already truncated payer getters, so a change to city, state, postal code or country
        /// shows on the very next read; there is no backing field.
        /// </summary>
        public string? PAYERS_city_state_country_zip_ {
            get
            {
                CityStateZipCountryFormatter formatter = new CityStateZipCountryFormatter();
                formatter.City = this.PAYERS_city_;
                formatter.State = this.PAYERS_state_;
                formatter.Zip = this.PAYERS_postal_code_;
                formatter.Country = this.PAYERS_country_;

                return formatter.Format();
            }
        }
        
        /// <summary>
        /// Built the same way as the payer line, but fed from the recipient city, state and country
        /// getters, with RECIPIENTS_ZIP_ as the zip.
        /// </summary>
        public string? RECIPIENTS_city_state_country_zip_ {
            get
            {
                CityStateZipCountryFormatter formatter = new CityStateZipCountryFormatter();
                formatter.City = this.RECIPIENTS_city_;
                formatter.State = this.RECIPIENTS_state_;
                formatter.Zip = this.RECIPIENTS_ZIP_;
                formatter.Country = this.RECIPIENTS_country_;

                return formatter.Format();
            }
        }
        
        public string? PAYERS_email_
        {
            get => _PAYERS_email_?.Truncate(250);
            set => _PAYERS_email_ = value?.Truncate(250);
        }
        
        public string? RECIPIENTS_email_
        {
            get => _RECIPIENTS_email_?.Truncate(250);
            set => _RECIPIENTS_email_ = value?.Truncate(250);
        }
        
        public string? RECIPIENTS_phone_
        {
            get => _RECIPIENTS_phone_?.Truncate(14);
            set => _RECIPIENTS_phone_ = value?.Truncate(14);
        }
        
        public string? PAYERS_street_address1_
        {
            get => _PAYERS_street_address1_?.Truncate(40);
            set => _PAYERS_street_address1_ = value?.Truncate(40);
        }
        
        public string? PAYERS_street_address2_
        {
            get => _PAYERS_street_address2_?.Truncate(40);
            set => _PAYERS_street_address2_ = value?.Truncate(40);
        }
        
        private string PayerToField(string payerFieldName)
        {
            return "";
        }
        
        private string RecipientToField(string recipientFieldName)
        {
            return "";
        }
        
        /// <summary>
        /// Produces one ValidationResult per call: the three validation passes fill _formErrors,
        /// then the failing results are folded into a brace-wrapped string of "field":"messages"
        /// pairs, followed by optional isPayerValid, isRecipientValid and form entries.
        /// </summary>
        public ValidationResult Validate()
        {
            // Clearing first keeps errors from an earlier call out of this result; without it, a
            // field corrected since the last call would still be reported.
            _formErrors.Clear();
            // Payer checks run only when this instance also implements IFireFormPayer; otherwise
            // the payer section adds no errors.
            IFireFormPayer? payer = this as IFireFormPayer;
            if (payer != null)
            {
                PayerValidation(payer);
            }

            // Recipient checks are likewise skipped unless IFireFormRecipient is implemented.
            IFireFormRecipient? recipient = this as IFireFormRecipient;
            if (recipient != null)
            {
                RecipientValidation(recipient);
            }
            FormValidation();

            bool isValid = true;
            bool isPayerValid = true;
            bool isRecipientValid = true;
            List<string> completeResultStrings = new List<string>();
            HashSet<string> menuList = new HashSet<string>();
            // Keeps only failing results and groups them by Field in the order each field first
            // appears; for example, results (X,"A"), (X,"A"), (Y,"B") become group X with two
            // results and group Y with one.
            var groupByFields = _formErrors
                .Where((q) => !q.IsValid)
                .GroupBy( q=>q.Field!, (key, g) => new {field = key, validators=g.ToList()});
            
            foreach (var group in groupByFields)
            {
                isValid = false;
                List<string> errorMessages = new List<string>();
                // Distinct together with the Contains check keeps each message once per field, so
                // group X above yields the single message "A"; menuList gathers messages across
                // all fields and, being a HashSet, also holds each text once.
                foreach (var fieldValidators in group.validators.Distinct())
                {
                    if (!errorMessages.Contains(fieldValidators.Message!))
                    {
                        errorMessages.Add(fieldValidators.Message!);
                    }
                    menuList.Add(fieldValidators.Message!);
                }
                // Messages for one field are joined with a pipe, giving for example "A|C" when a
                // field fails two different checks.
                string errors = String.Join("|", errorMessages);

                // A field can sit in both sets, and one failure then clears both flags; a field in
                // neither set affects only isValid.
                if (_payerFields.Contains(group.field))
                {
                    isPayerValid = false;
                }

                if (_recipientFields.Contains(group.field))
                {
                    isRecipientValid = false;
                }
                
                // Adds an entry of the form "X":"A" for each failing field, in group order.
                completeResultStrings.Add($"\"{group.field}\":\"{errors}\"");
            }

            // Summary flags are added only when false, so a valid payer or recipient section
            // produces no isPayerValid or isRecipientValid entry at all.
            if (!isPayerValid)
            {
                completeResultStrings.Add($"\"{"isPayerValid"}\":\"{"false"}\"");
            }

            if (!isRecipientValid)
            {
                completeResultStrings.Add($"\"{"isRecipientValid"}\":\"{"false"}\"");
            }

            string menuErrors = String.Join("|", menuList);
            
            // A form entry appears only when at least one failing message exists; with no failures
            // the list stays empty and jsonResult becomes "{  }" with two spaces.
            if (menuErrors.Length > 0)
            {
                completeResultStrings.Add($"\"{"form"}\":\"{menuErrors}\"");
            }
            
            // With groups X and Y from the example, jsonResult reads { "X":"A", "Y":"B",
            // "form":... }, where the form value holds A and B joined by a pipe in the HashSet's
            // enumeration order.
            string jsonResult = "{ " + String.Join(", ", completeResultStrings) + " }";
            
            // isValid turns false as soon as any field has a failing result, whether or not that
            // field belongs to the payer or recipient sets.
            ValidationResult result = new ValidationResult(Id, isValid,jsonResult);
            
            return result;
            
        }

        private void FormValidation()
        {
        }

        /// <summary>
        /// Required checks and format checks come in pairs: each format check is guarded by
        /// !IsEmpty, so an empty field gets only "This field is required." and a filled but
        /// malformed field gets only the format message. Phone and email have no required check and
        /// are tested only when filled in.
        /// </summary>
        private void PayerValidation(IFireFormPayer payer)
        {
            ValidateTrue(payer.TinNumber.IsEmpty(), "This field is required.", new string[]{PayerToField("TinNumber") });
            ValidateTrue(payer.Name.IsEmpty(), "This field is required.", new string[]{PayerToField("Name") });
            // The pattern allows letters, digits, comma, period, ampersand, apostrophe, hyphen and
            // space; "A & B Co." passes, while "A/B" fails on the slash.
            ValidateTrue(!payer.Name.IsEmpty() && !payer.Name!.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"), "Payer name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", new string[]{PayerToField("Name") });
            ValidateTrue(payer.StreetAddress.IsEmpty(), "This field is required.", new string[]{PayerToField("StreetAddress") });
            ValidateTrue(payer.Country.IsEmpty(), "This field is required.", new string[]{PayerToField("Country") });
            // Only the exact text US matches, so a payer in any other country fails here even
            // after the required check has passed.
            ValidateTrue(!payer.Country.IsEmpty() && !payer.Country!.IsMatch("^(US)$"), "Only US is accepted for Payer country.", new string[]{PayerToField("Country") });
            ValidateTrue(payer.State.IsEmpty(), "This field is required.", new string[]{PayerToField("State") });
            // The state must equal one of the listed two-letter codes exactly, since the
            // alternation is anchored at both ends.
            ValidateTrue(!payer.State.IsEmpty() && !payer.State!.IsMatch("^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"), "Please enter a valid state code.", new string[]{PayerToField("State") });
            ValidateTrue(payer.City.IsEmpty(), "This field is required.", new string[]{PayerToField("City") });
            ValidateTrue(payer.PostalCode.IsEmpty(), "This field is required.", new string[]{PayerToField("PostalCode") });
            // Accepts 5 digits, 9 digits, or 5 digits, a hyphen and 4 digits: "12345", "123456789"
            // and "12345-6789" pass, while "1234" and "12345-678" fail.
            ValidateTrue(!payer.PostalCode.IsEmpty() && !payer.PostalCode!.IsMatch("^(\\d{5})$|^(\\d{9})$|^(\\d{5})-(\\d{4})$"), "Please enter a valid ZIP code.", new string[]{PayerToField("PostalCode") });
            // Optional parentheses around the area code, then optional hyphens and spaces between
            // groups: "(555) 123-4567" and "5551234567" both match, while a 9-digit number fails.
            ValidateTrue(!payer.PhoneNumber.IsEmpty() && !payer.PhoneNumber!.IsMatch("^\\(?\\d{3}\\)?-? *\\d{3}-? *-?\\d{4}$"), "Please enter a valid phone number.", new string[]{PayerToField("PhoneNumber") });
            ValidateTrue(!payer.Email.IsEmpty() && !payer.Email!.IsMatch("^.+@[a-zA-Z0-9-]+\\.[a-zA-Z0-9-.]+$"), "Please enter a valid email.", new string[]{PayerToField("Email") });
        }

        /// <summary>
        /// Validate the recipient portion of the form.
        /// </summary>
        private void RecipientValidation(IFireFormRecipient recipient)
        {
            // WelmeTix1095B's recipient's SSN number is not required
            if (!(this is I_1095_B))
            {
                ValidateTrue(recipient.TinNumber.IsEmpty(), "This field is required.",
                    new string[] { RecipientToField("TinNumber") });
            }

            // First name has no required check, only the character-set check when present; the
            // last name below is both required and checked.
            ValidateTrue(!recipient.FirstName.IsEmpty() && !recipient.FirstName!.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"), "Recipient first name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
                new string[]{ RecipientToField("FirstName") });
            ValidateTrue(recipient.LastName.IsEmpty(), "This field is required.", new string[]{RecipientToField("LastName") });
            ValidateTrue(!recipient.LastName.IsEmpty() && !recipient.LastName!.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"), "Recipient last name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", new string[]{RecipientToField("LastName") });
            // A middle name, when present, is checked against a letters-only pattern.
            ValidateTrue(!recipient.MiddleName.IsEmpty() && !recipient.MiddleName!.IsMatch("^[a-zA-Z]*$|^$"), "Recipient's Middle Initial may only contain 1 alpha character.", new string[]{RecipientToField("MiddleName") });
            ValidateTrue(!recipient.Suffix.IsEmpty() && !recipient.Suffix!.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"), "Recipient suffix may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", new string[]{RecipientToField("Suffix") });
            ValidateTrue(recipient.StreetAddress1.IsEmpty(), "This field is required.", new string[]{RecipientToField("StreetAddress1") });
            ValidateTrue(recipient.Country.IsEmpty(), "This field is required.", new string[]{RecipientToField("Country") });
            // Recipient country must equal one of the two-letter codes in this list; unlike the
            // payer, a country other than US is accepted as long as it is listed.
            ValidateTrue(!recipient.Country.IsEmpty() && !recipient.Country!.IsMatch("^(AF|AX|AL|AG|AQ|AN|AO|AV|AY|AC|AR|AM|AA|AT|AS|AU|AJ|BF|BA|FQ|BG|BB|BO|BE|BH|BN|BD|BT|BL|BK|BC|BV|BR|IO|VI|BX|BU|UV|BM|BY|CB|CM|CA|CV|CJ|CT|CD|CI|CH|KT|IP|CK|CO|CN|CF|CG|CW|CR|CS|IV|HR|CU|UC|CY|EZ|DA|DX|DJ|DO|DR|TT|EC|EG|ES|EK|ER|EN|ET|FK|FO|FM|FJ|FI|FR|FP|FS|GB|GA|GG|GM|GH|GI|GR|GL|GJ|GQ|GT|GK|GV|PU|GY|HA|HM|VT|HO|HK|HQ|HU|IC|IN|ID|IR|IZ|EI|IS|IT|JM|JN|JA|DQ|JE|JQ|JO|KZ|KE|KQ|KR|KN|KS|KV|KU|KG|LA|LG|LE|LT|LI|LY|LS|LH|LU|MC|MK|MA|MI|MY|MV|ML|MT|IM|RM|MR|MP|MF|MX|MQ|MD|MN|MG|MJ|MH|MO|MZ|WA|NR|BQ|NP|NL|NC|NZ|NU|NG|NI|NE|NF|CQ|NO|MU|OC|PK|PS|LQ|PM|PP|PF|PA|PE|RP|PC|PL|PO|RQ|QA|RO|RS|RW|TB|RN|WS|SM|TP|SA|SG|RI|SE|SL|SN|NN|LO|SI|BP|SO|SF|SX|SP|PG|CE|SH|SC|ST|SB|VC|SU|NS|SV|WZ|SW|SZ|SY|TW|TI|TZ|TH|TO|TL|TN|TD|TS|TU|TX|TK|TV|UG|UP|AE|UK|US|UY|UZ|NH|VE|VM|VQ|WQ|WF|WI|YM|ZA|ZI)$"), "Please enter a valid country code.", new string[]{RecipientToField("Country") });
            // State is required for every country, but the next check enforces its code list only
            // when Country equals US, so a non-US state passes as soon as it is non-empty.
            ValidateTrue(recipient.State.IsEmpty(), "This field is required.", new string[]{RecipientToField("State") });
            ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.State.IsEmpty() && !recipient.State!.IsMatch("^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"), "Please enter a valid state code.", new string[]{RecipientToField("State") });
            ValidateTrue(recipient.City.IsEmpty(), "This field is required.", new string[]{RecipientToField("City") });
            ValidateTrue(recipient.PostalCode.IsEmpty(), "This field is required.", new string[]{RecipientToField("PostalCode") });
            // ZIP format is likewise enforced only for US recipients; a non-US postal code just
            // has to be non-empty.
            ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.PostalCode.IsEmpty() && !recipient.PostalCode!.IsMatch("^(\\d{5})$|^(\\d{9})$|^(\\d{5})-(\\d{4})$"), "Please enter a valid ZIP code.", new string[]{RecipientToField("PostalCode") });
            ValidateTrue(!recipient.PhoneNumber.IsEmpty() && !recipient.PhoneNumber!.IsMatch("^\\(?\\d{3}\\)?-? *\\d{3}-? *-?\\d{4}$"), "Please enter a valid phone number.", new string[]{RecipientToField("PhoneNumber") });
            ValidateTrue(!recipient.Email.IsEmpty() && !recipient.Email!.IsMatch("^.+@[a-zA-Z0-9-]+\\.[a-zA-Z0-9-.]+$"), "Please enter a valid email.", new string[]{RecipientToField("Email") });
        }

        /// <summary>
        /// Records one failing ValidatorResult per name in fields when trueExpression holds; with
        /// an empty fields array nothing is recorded even when the condition is true. Passing
        /// checks add nothing, so this helper puts only failures into _formErrors.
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
        /// Inverse of ValidateTrue: it records failures when falseExpression is false, so
        /// ValidateFalse(x &gt; 0, msg, "F") adds an error for F when x is 0.
        /// </summary>
        private void ValidateFalse(bool falseExpression, String message, params string[] fields)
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
        ///     Places the Form data into a List of FieldData. You can use the List of FieldData to fill in an IRS PDF
        ///     with data.
        /// </summary>
        public List<FieldData> ToFieldData()
        {
            // Builds the list in a fixed order, one entry per field, reading each value through
            // its getter so that truncation and the on-demand address formatting apply; every name
            // ends in # and matches its property name.
            var retVal = new List<FieldData>();
            retVal.Add(new FieldDataBool {  Name="VOID_#", Value = VOID_});
            retVal.Add(new FieldDataString {Name = "calendar_year_#", Value = calendar_year_});
            retVal.Add(new FieldDataString {Name = "PAYERS_phone_#", Value = PAYERS_phone_});
            retVal.Add(new FieldDataBool {Name = "CORRECTED_#", Value = CORRECTED_});
            retVal.Add(new FieldDataString {Name = "PAYERS_name1_#", Value = PAYERS_name1_});
            retVal.Add(new FieldDataString {Name = "PAYERS_city_#", Value = PAYERS_city_});
            retVal.Add(new FieldDataString {Name = "PAYERS_state_#", Value = PAYERS_state_});
            retVal.Add(new FieldDataString {Name = "PAYERS_country_#", Value = PAYERS_country_});
            retVal.Add(new FieldDataString {Name = "PAYERS_postal_code_#", Value = PAYERS_postal_code_});
            retVal.Add(new FieldDataString {Name = "PAYERS_telephone_number_#", Value = PAYERS_telephone_number_});
            retVal.Add(new FieldDataString {Name = "PAYERS_TIN_#", Value = PAYERS_TIN_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_TIN_#", Value = RECIPIENTS_TIN_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_name1_#", Value = RECIPIENTS_name1_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_name2_#", Value = RECIPIENTS_name2_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_address2_#", Value = RECIPIENTS_address2_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_address1_#", Value = RECIPIENTS_address1_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_city_#", Value = RECIPIENTS_city_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_state_#", Value = RECIPIENTS_state_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_country_#", Value = RECIPIENTS_country_});
            retVal.Add(new FieldDataString {Name = "RECIPIENTS_ZIP_#", Value = RECIPIENTS_ZIP_});
            retVal.Add(new FieldDataString {Name = "Account_number_#", Value = Account_number_});
            retVal.Add(new FieldDataBool {Name = "FATCA_filiing_requirement_#", Value = FATCA_filiing_requirement_});
            // A C# identifier cannot begin with a digit, so the property carries a leading
            // underscore that this field name leaves out.
            retVal.Add(new FieldDataBool {Name = "2nd_TIN_not_#", Value = _2nd_TIN_not_});
            retVal.Add(new FieldDataString {Name = "State_identification_b_#", Value = State_identification_b_});
            retVal.Add(new FieldDataString {Name = "State_identification_a_#", Value = State_identification_a_});
            retVal.Add(new FieldDataDecimal() {Name = "State_tax_withheld_a_#", Value = State_tax_withheld_a_});
            retVal.Add(new FieldDataDecimal() {Name = "State_tax_withheld_b_#", Value = State_tax_withheld_b_});
            retVal.Add(new FieldDataDecimal() {Name = "Issue_discount_#", Value = Issue_discount_});
            retVal.Add(new FieldDataDecimal() {Name = "periodic_interest_#", Value = periodic_interest_});
            retVal.Add(new FieldDataDecimal() {Name = "Fed_incometax_withheld_#", Value = Fed_incometax_withheld_});
            retVal.Add(new FieldDataDecimal() {Name = "early_withdrawal_penalty_#", Value = early_withdrawal_penalty_});
            retVal.Add(new FieldDataDecimal() {Name = "Acquisition_premium_#", Value = Acquisition_premium_});
            retVal.Add(new FieldDataDecimal() {Name = "Market_discount_#", Value = Market_discount_});
            retVal.Add(new FieldDataDecimal() {Name = "Discount_USTreasury_obligations_#", Value = Discount_USTreasury_obligations_});
            retVal.Add(new FieldDataDecimal() {Name = "Investment_expenses_#", Value = Investment_expenses_});
            retVal.Add(new FieldDataDecimal() {Name = "Bond_premium_#", Value = Bond_premium_});
            retVal.Add(new FieldDataDecimal() {Name = "Tax_exempt_OID_#", Value = Tax_exempt_OID_});
            retVal.Add(new FieldDataString {Name = "State_a2_#", Value = State_a2_});
            retVal.Add(new FieldDataString {Name = "State_b2_#", Value = State_b2_});
            retVal.Add(new FieldDataString {Name = "Description_#", Value = Description_});
            // The composite address lines are computed at this point, so they reflect the city,
            // state, country and postal fields as they stand when ToFieldData is called.
            retVal.Add(new FieldDataString() {Name = "PAYERS_city_state_country_zip_#", Value = PAYERS_city_state_country_zip_});
            retVal.Add(new FieldDataString() {Name = "RECIPIENTS_city_state_country_zip_#", Value = RECIPIENTS_city_state_country_zip_});
            retVal.Add(new FieldDataString() {Name = "PAYERS_email_#", Value = PAYERS_email_});
            retVal.Add(new FieldDataString() {Name = "RECIPIENTS_email_#", Value = RECIPIENTS_email_});
            retVal.Add(new FieldDataString() {Name = "RECIPIENTS_phone_#", Value = RECIPIENTS_phone_});
            retVal.Add(new FieldDataString() {Name = "PAYERS_street_address1_#", Value = PAYERS_street_address1_});
            retVal.Add(new FieldDataString() {Name = "PAYERS_street_address2_#", Value = PAYERS_street_address2_});
            return retVal;
        }
        
        /// <summary>
        /// Drops one leading underscore only when a digit follows it: "_2nd_TIN_not_" becomes
        /// "2nd_TIN_not_", while "_abc" and the one-character "_" come back unchanged; a null value
        /// throws, because value.Length is read first.
        /// </summary>
        private string StripLeadingUnderscore(string value)
        {
            if (value.Length >= 2 && value[0] == '_' && char.IsDigit(value[1]))
            {
                return value.Substring(1);
            }

            return value;
        }
        
        /// <summary>
        /// Empty array shared by all instances; StateFilingList copies it, so callers never receive
        /// the array itself.
        /// </summary>
        private static readonly string[] StateFiling = new string[0];
    }
}
