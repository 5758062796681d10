/*
 * Holds one 2021 5498-SA record: trustee and participant names, addresses, TINs and contacts as
 * strings, contribution and value amounts as nullable decimals, two nullable flags and an
 * account-type enum. Every string property passes its value through Truncate with a fixed limit on
 * both write and read, and null stays null. Validate resets the instance's shared error list, runs
 * the payer and recipient checks only when this object implements those interfaces, then runs
 * FormValidation, and folds the failures into one brace-wrapped string of quoted key/value pairs.
 * ToFieldData flattens the current values into named FieldData entries, each named after its
 * property with a "#" suffix.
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
    [FireFormInterfaces.FormType("5498-SA")]
    [FireFormInterfaces.FormYear(2021)]
    [FireFormInterfaces.DataObject]
    [FireFormInterfaces.DataOperationClass(typeof(RalriTo.Forms2021._5498_SA_DatabaseOperations))]
    public class _5498_SA : FireFormInterfaces.Forms2021.I_5498_SA, IId, IFormValidation
    {
        /// <summary>
        /// The array has no entries, so StateFilingList returns an empty list. Because the list is
        /// built from the array, a caller that edits the returned list does not change this shared
        /// static array.
        /// </summary>
        private static readonly string[] StateFiling = new string[]
        {
        };
        public List<string> StateFilingList()
        {
            return new List<string>(StateFiling);
        }
        // backing store fields
        private string _TRUSTEES_phone_;
        private string _TRUSTEES_Name1_;
        private string _TRUSTEES_Name2_;
        private string _TRUSTEES_address_1_;
        private string _TRUSTEES_address_2_;
        private string _TRUSTEES_city_;
        private string _TRUSTEES_state_;
        private string _TRUSTEES_country_code_;
        private string _TRUSTEES_ZIP_code_;
        private string _TRUSTEES_telephone_number_;
        private string _TRUSTEES_TIN_;
        private string _PARTICIPANTS_TIN_;
        private string _PARTICIPANTS_Name1_;
        private string _PARTICIPANTS_Name2_;
        private string _PARTICIPANTS_address_1_;
        private string _PARTICIPANTS_city_;
        private string _PARTICIPANTS_state_;
        private string _PARTICIPANTS_country_;
        private string _PARTICIPANTS_ZIP_;
        private string _Account_number_;
        private string _TRUSTEES_email_;
        private string _PARTICIPANTS_email_;
        private string _PARTICIPANTS_phone_;

        // implement interface properties

        // Database Id
        public long Id { get; set; }

        public Boolean? VOID_ { get; set; }

        /// <summary>
        /// Both the setter and the getter pass the value through Truncate(14). The null-conditional
        /// call means a null value is stored and returned as null, and Truncate is not called.
        /// </summary>
        public string TRUSTEES_phone_
        {
            get { return _TRUSTEES_phone_?.Truncate(14); }
            set { _TRUSTEES_phone_ = value?.Truncate(14); }
        }

        public Boolean? CORRECTED_ { get; set; }

        public string TRUSTEES_Name1_
        {
            get { return _TRUSTEES_Name1_?.Truncate(40); }
            set { _TRUSTEES_Name1_ = value?.Truncate(40); }
        }

        public string TRUSTEES_Name2_
        {
            get { return _TRUSTEES_Name2_?.Truncate(40); }
            set { _TRUSTEES_Name2_ = value?.Truncate(40); }
        }

        public string TRUSTEES_address_1_
        {
            get { return _TRUSTEES_address_1_?.Truncate(40); }
            set { _TRUSTEES_address_1_ = value?.Truncate(40); }
        }

        public string TRUSTEES_address_2_
        {
            get { return _TRUSTEES_address_2_?.Truncate(40); }
            set { _TRUSTEES_address_2_ = value?.Truncate(40); }
        }

        public string TRUSTEES_city_
        {
            get { return _TRUSTEES_city_?.Truncate(40); }
            set { _TRUSTEES_city_ = value?.Truncate(40); }
        }

        /// <summary>
        /// State strings use a limit of 23 and country codes a limit of 2, while the street and
        /// name fields above use 40.
        /// </summary>
        public string TRUSTEES_state_
        {
            get { return _TRUSTEES_state_?.Truncate(23); }
            set { _TRUSTEES_state_ = value?.Truncate(23); }
        }

        public string TRUSTEES_country_code_
        {
            get { return _TRUSTEES_country_code_?.Truncate(2); }
            set { _TRUSTEES_country_code_ = value?.Truncate(2); }
        }

        public string TRUSTEES_ZIP_code_
        {
            get { return _TRUSTEES_ZIP_code_?.Truncate(15); }
            set { _TRUSTEES_ZIP_code_ = value?.Truncate(15); }
        }

        public string TRUSTEES_telephone_number_
        {
            get { return _TRUSTEES_telephone_number_?.Truncate(15); }
            set { _TRUSTEES_telephone_number_ = value?.Truncate(15); }
        }

        public string TRUSTEES_TIN_
        {
            get { return _TRUSTEES_TIN_?.Truncate(11); }
            set { _TRUSTEES_TIN_ = value?.Truncate(11); }
        }

        public string PARTICIPANTS_TIN_
        {
            get { return _PARTICIPANTS_TIN_?.Truncate(11); }
            set { _PARTICIPANTS_TIN_ = value?.Truncate(11); }
        }

        public string PARTICIPANTS_Name1_
        {
            get { return _PARTICIPANTS_Name1_?.Truncate(40); }
            set { _PARTICIPANTS_Name1_ = value?.Truncate(40); }
        }

        public string PARTICIPANTS_Name2_
        {
            get { return _PARTICIPANTS_Name2_?.Truncate(40); }
            set { _PARTICIPANTS_Name2_ = value?.Truncate(40); }
        }

        public string PARTICIPANTS_address_1_
        {
            get { return _PARTICIPANTS_address_1_?.Truncate(40); }
            set { _PARTICIPANTS_address_1_ = value?.Truncate(40); }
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

        public Decimal? Total_contributions_made_2018_ { get; set; }

        public Decimal? Archer_MSA_made_2018_ { get; set; }

        public Decimal? FMV_ { get; set; }

        /// <summary>
        /// ToFieldData writes this enum as text. A member named NoSelection is written as an empty
        /// string, and a leading underscore before a digit is removed from the member name.
        /// </summary>
        public FireFormInterfaces.Forms2021.e_5498_SAType_of_account_ Type_of_account_ { get; set; }

        public Decimal? Rollover_contributions_ { get; set; }

        public Decimal? Total_contrib_2019_ { get; set; }

        /// <summary>
        /// This is a read-only value with no backing field. Each read creates a new formatter from
        /// the truncated city, state, ZIP and country properties, so it always reflects the current
        /// values.
        /// </summary>
        public string TRUSTEES_city_state_country_zip_ 
        {
            get
            {
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = TRUSTEES_city_;
                formatter.State = TRUSTEES_state_;
                formatter.Zip = TRUSTEES_ZIP_code_;
                formatter.Country = TRUSTEES_country_code_;

                return formatter.Format();
            }
        }

        public string PARTICIPANTS_city_state_country_zip_ 
        {
            get
            {
                var formatter = new CityStateZipCountryFormatter();
                formatter.City = PARTICIPANTS_city_;
                formatter.State = PARTICIPANTS_state_;
                formatter.Zip = PARTICIPANTS_ZIP_;
                formatter.Country = PARTICIPANTS_country_;

                return formatter.Format();
            }
        }

        public string TRUSTEES_email_
        {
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
            get { return _PARTICIPANTS_phone_?.Truncate(14); }
            set { _PARTICIPANTS_phone_ = value?.Truncate(14); }
        }

        
/// <summary>
/// This is the error list that Validate and its helpers share. ValidateTrue and ValidateFalse
/// append failed results to it, and Validate clears it first so that an earlier run's failures are
/// not counted twice.
/// </summary>
private List<ValidatorResult> _formErrors = new List<ValidatorResult>();

/// <summary>
/// If a failing field's name is in one of these sets, Validate adds the matching isPayerValid or
/// isRecipientValid entry to its output.
/// </summary>
private HashSet<string> _payerFields = new HashSet<string>();
private HashSet<string> _recipientFields = new HashSet<string>();

/// <summary>
/// The switch has only a discard arm, so every payer name maps to the empty string. As a result,
/// all payer failures are grouped under the field key "".
/// </summary>
private string PayerToField(string payerFieldName)
{
   return payerFieldName switch
   {
      _ => ""
   };
}

/// <summary>
/// As with PayerToField, the single discard arm maps every recipient name to "". Recipient failures
/// therefore share the same empty key as payer failures.
/// </summary>
private string RecipientToField(string recipientFieldName)
{
   return recipientFieldName switch
   {
      _ => ""
   };
}

/// <summary>
/// Returns a ValidationResult holding the Id, an overall flag and a summary string. The flag is
/// false as soon as any failed ValidatorResult exists.
/// </summary>
public ValidationResult Validate()
{   
    _formErrors.Clear();
    // The pattern match tests the runtime object. If it does not implement IFireFormPayer, no
    // payer rule runs and no payer errors can appear.
    if (this is IFireFormPayer payer)
    {
        PayerValidation(payer);
    }
    if (this is IFireFormRecipient recipient)
    {
        RecipientValidation(recipient);
    }
    FormValidation();

    var isValid = true;
    var isPayerValid = true;
    var isRecipientValid = true;
    var fieldErrors = new List<string>();
    var formValidations = new HashSet<string>();
    // Only failed results are kept. GroupBy produces one group per field key, in the order each
    // key first appears in _formErrors.
    var errorFields = this._formErrors.Where(q => q.IsValid == false).GroupBy(q => q.Field, (key, g) => new { field = key, validators = g.ToList() });
    foreach (var errorField in errorFields)
    {
        isValid = false;
        var fieldErrorMessages = new List<string>();
        // Distinct compares ValidatorResult objects by their own equality, so identical messages
        // can still get through. The Contains check is what removes repeated text within one
        // field. For example, two "This field is required." entries on "" give a single message.
        foreach (var validator in errorField.validators.Distinct())
        {
            if (!fieldErrorMessages.Contains(validator.Message))
            {
                fieldErrorMessages.Add(validator.Message);
            }
            // formValidations gathers every failing message across all fields into a set. Each
            // distinct text is kept once, and that set later becomes the "form" entry.
            formValidations.Add(validator.Message);
        }
        var errorMessage = string.Join("|", fieldErrorMessages);
        if (_payerFields.Contains(errorField.field))
        {
            isPayerValid = false;
        }

        if (_recipientFields.Contains(errorField.field))
        {
            isRecipientValid = false;
        }

        // Each field contributes "field":"msg1|msg2", with its messages joined by a pipe in
        // first-seen order.
        fieldErrors.Add($"\"{errorField.field}\":\"{errorMessage}\"");
    }

    if (!isPayerValid)
    {
        fieldErrors.Add($"\"{"isPayerValid"}\":\"{"false"}\"");
    }

     if (!isRecipientValid)
    {
        fieldErrors.Add($"\"{"isRecipientValid"}\":\"{"false"}\"");
    }

    var formErrorJoin = string.Join("|", formValidations);
    if (formErrorJoin.Length > 0)
    {
        fieldErrors.Add($"\"{"form"}\":\"{formErrorJoin}\"");
    }

    // Entries appear in this order: field entries, then the payer and recipient flags, then
    // "form". Errors A and B on key "" give { "":"A|B", "form":"A|B" }. With no errors the result
    // is braces around two spaces, and isValid stays true.
    var validationString = $"{{ {string.Join(", ", fieldErrors)} }}";
    var result = new ValidationResult(this.Id, isValid, validationString);

    return result;
}

/// <summary>
/// The body is empty, so the result depends only on the payer and recipient rules.
/// </summary>
private void FormValidation() 
{
   
}

/// <summary>
/// Each ValidateTrue call records an error when its condition holds. Format rules are guarded with
/// !IsEmpty, so an empty required value gets only "This field is required." and not a second format
/// message.
/// </summary>
private void PayerValidation(IFireFormPayer payer) 
{
   ValidateTrue(payer.TinNumber.IsEmpty(), "This field is required.", PayerToField("TinNumber"));
   ValidateTrue(payer.Name.IsEmpty(), "This field is required.", PayerToField("Name"));
   // The first alternative allows letters, digits, comma, period, ampersand, apostrophe, hyphen
   // and space. The ^$ alternative also accepts an empty string.
   ValidateTrue(!payer.Name.IsEmpty() && !payer.Name.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"), $"Payer name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", PayerToField("Name"));
   ValidateTrue(payer.StreetAddress.IsEmpty(), "This field is required.", PayerToField("StreetAddress"));
   ValidateTrue(payer.Country.IsEmpty(), "This field is required.", PayerToField("Country"));
   // Only the exact text US passes. Any other non-empty country records this message.
   ValidateTrue(!payer.Country.IsEmpty() && !payer.Country.IsMatch("^(US)$"), $"Only US is accepted for Payer country.", PayerToField("Country"));
   ValidateTrue(payer.State.IsEmpty(), "This field is required.", PayerToField("State"));
   ValidateTrue(!payer.State.IsEmpty() && !payer.State.IsMatch("^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"), "Please enter a valid state code.", PayerToField("State"));
   ValidateTrue(payer.City.IsEmpty(), "This field is required.", PayerToField("City"));
   ValidateTrue(payer.PostalCode.IsEmpty(), "This field is required.", PayerToField("PostalCode"));
   // Accepts five digits, nine digits, or five digits, a hyphen and four digits. "12345-6789"
   // passes, while "1234" and "12345-67" fail.
   ValidateTrue(!payer.PostalCode.IsEmpty() && !payer.PostalCode.IsMatch("^(\\d{5})$|^(\\d{9})$|^(\\d{5})-(\\d{4})$"), "Please enter a valid ZIP code.", PayerToField("PostalCode"));
   // The phone number is optional, and only a non-empty value is checked. The area code may be in
   // parentheses, and hyphens or spaces may follow it and the next three digits. "555-123-4567"
   // and "(555) 1234567" both match.
   ValidateTrue(!payer.PhoneNumber.IsEmpty() && !payer.PhoneNumber.IsMatch("^\\(?\\d{3}\\)?-? *\\d{3}-? *-?\\d{4}$"), "Please enter a valid phone number.", PayerToField("PhoneNumber"));
   // The pattern needs at least one character, then @, then a label of letters, digits or hyphens,
   // a dot, and a tail that may contain more dots.
   ValidateTrue(!payer.Email.IsEmpty() && !payer.Email.IsMatch("^.+@[a-zA-Z0-9-]+\\.[a-zA-Z0-9-.]+$"), "Please enter a valid email.", PayerToField("Email"));
}

/// <summary>
/// This follows the same pattern as the payer rules. Here, though, first name, middle name and
/// suffix are optional and are only checked for format, while last name, street, country, state,
/// city and ZIP are required.
/// </summary>
private void RecipientValidation(IFireFormRecipient recipient) 
{
   if (!(this is I_1095_B)) // 1095_B do not require tins
   {
      ValidateTrue(recipient.TinNumber.IsEmpty(), "This field is required.", RecipientToField("TinNumber"));
   }
   ValidateTrue(!recipient.FirstName.IsEmpty() && !recipient.FirstName.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"), $"Recipient first name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", RecipientToField("FirstName"));
   ValidateTrue(recipient.LastName.IsEmpty(), "This field is required.", RecipientToField("LastName"));
   ValidateTrue(!recipient.LastName.IsEmpty() && !recipient.LastName.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"), $"Recipient last name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", RecipientToField("LastName"));
   // This rule accepts any run of letters, including more than one.
   ValidateTrue(!recipient.MiddleName.IsEmpty() && !recipient.MiddleName.IsMatch("^[a-zA-Z]*$|^$"), $"Recipient's Middle Initial may only contain 1 alpha character.", RecipientToField("MiddleName"));
   ValidateTrue(!recipient.Suffix.IsEmpty() && !recipient.Suffix.IsMatch("^[a-zA-Z0-9,.&'\\- ]*$|^$"), $"Recipient suffix may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", RecipientToField("Suffix"));
   ValidateTrue(recipient.StreetAddress1.IsEmpty(), "This field is required.", RecipientToField("StreetAddress1"));
   ValidateTrue(recipient.Country.IsEmpty(), "This field is required.", RecipientToField("Country"));
   // The country must be one of the two-letter codes in this alternation. Any other non-empty
   // value records "Please enter a valid country code."
   ValidateTrue(!recipient.Country.IsEmpty() && !recipient.Country.IsMatch("^(AF|AX|AL|AG|AQ|AN|AO|AV|AY|AC|AR|AM|AA|AT|AS|AU|AJ|BF|BA|FQ|BG|BB|BO|BE|BH|BN|BD|BT|BL|BK|BC|BV|BR|IO|VI|BX|BU|UV|BM|BY|CB|CM|CA|CV|CJ|CT|CD|CI|CH|KT|IP|CK|CO|CN|CF|CG|CW|CR|CS|IV|HR|CU|UC|CY|EZ|DA|DX|DJ|DO|DR|TT|EC|EG|ES|EK|ER|EN|ET|FK|FO|FM|FJ|FI|FR|FP|FS|GB|GA|GG|GM|GH|GI|GR|GL|GJ|GQ|GT|GK|GV|PU|GY|HA|HM|VT|HO|HK|HQ|HU|IC|IN|ID|IR|IZ|EI|IS|IT|JM|JN|JA|DQ|JE|JQ|JO|KZ|KE|KQ|KR|KN|KS|KV|KU|KG|LA|LG|LE|LT|LI|LY|LS|LH|LU|MC|MK|MA|MI|MY|MV|ML|MT|IM|RM|MR|MP|MF|MX|MQ|MD|MN|MG|MJ|MH|MO|MZ|WA|NR|BQ|NP|NL|NC|NZ|NU|NG|NI|NE|NF|CQ|NO|MU|OC|PK|PS|LQ|PM|PP|PF|PA|PE|RP|PC|PL|PO|RQ|QA|RO|RS|RW|TB|RN|WS|SM|TP|SA|SG|RI|SE|SL|SN|NN|LO|SI|BP|SO|SF|SX|SP|PG|CE|SH|SC|ST|SB|VC|SU|NS|SV|WZ|SW|SZ|SY|TW|TI|TZ|TH|TO|TL|TN|TD|TS|TU|TX|TK|TV|UG|UP|AE|UK|US|UY|UZ|NH|VE|VM|VQ|WQ|WF|WI|YM|ZA|ZI)$"), "Please enter a valid country code.", RecipientToField("Country"));
   ValidateTrue(recipient.State.IsEmpty(), "This field is required.", RecipientToField("State"));
   // The state list is applied only when the country equals "US". For any other country, a
   // non-empty state passes whatever its value.
   ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.State.IsEmpty() && !recipient.State.IsMatch("^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"), "Please enter a valid state code.", RecipientToField("State"));
   ValidateTrue(recipient.City.IsEmpty(), "This field is required.", RecipientToField("City"));
   ValidateTrue(recipient.PostalCode.IsEmpty(), "This field is required.", RecipientToField("PostalCode"));
   // Like the state rule, the ZIP format is enforced only for "US". Foreign postal codes only need
   // to be non-empty.
   ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.PostalCode.IsEmpty() && !recipient.PostalCode.IsMatch("^(\\d{5})$|^(\\d{9})$|^(\\d{5})-(\\d{4})$"), "Please enter a valid ZIP code.", RecipientToField("PostalCode"));
   ValidateTrue(!recipient.PhoneNumber.IsEmpty() && !recipient.PhoneNumber.IsMatch("^\\(?\\d{3}\\)?-? *\\d{3}-? *-?\\d{4}$"), "Please enter a valid phone number.", RecipientToField("PhoneNumber"));
   ValidateTrue(!recipient.Email.IsEmpty() && !recipient.Email.IsMatch("^.+@[a-zA-Z0-9-]+\\.[a-zA-Z0-9-.]+$"), "Please enter a valid email.", RecipientToField("Email"));
}

/// <summary>
/// Adds one failed ValidatorResult per field name when the expression is true. If no field names
/// are passed, nothing is added even when the expression holds.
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
/// This is the mirror of ValidateTrue: it records a failure when the expression is false.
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
/// <summary>
/// Builds a new list on each call, in a fixed order. Strings come from the truncating getters, and
/// nullable flags and amounts are passed through as they are, nulls included.
/// </summary>
public List<FieldData> ToFieldData()
{
    var fields = new List<FieldData>();
    fields.Add(new FieldDataBool() { Name = "VOID_#", Value = VOID_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_phone_#", Value = TRUSTEES_phone_ });
    fields.Add(new FieldDataBool() { Name = "CORRECTED_#", Value = CORRECTED_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_Name1_#", Value = TRUSTEES_Name1_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_Name2_#", Value = TRUSTEES_Name2_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_address_1_#", Value = TRUSTEES_address_1_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_address_2_#", Value = TRUSTEES_address_2_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_city_#", Value = TRUSTEES_city_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_state_#", Value = TRUSTEES_state_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_country_code_#", Value = TRUSTEES_country_code_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_ZIP_code_#", Value = TRUSTEES_ZIP_code_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_telephone_number_#", Value = TRUSTEES_telephone_number_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_TIN_#", Value = TRUSTEES_TIN_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_TIN_#", Value = PARTICIPANTS_TIN_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_Name1_#", Value = PARTICIPANTS_Name1_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_Name2_#", Value = PARTICIPANTS_Name2_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_address_1_#", Value = PARTICIPANTS_address_1_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_city_#", Value = PARTICIPANTS_city_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_state_#", Value = PARTICIPANTS_state_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_country_#", Value = PARTICIPANTS_country_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_ZIP_#", Value = PARTICIPANTS_ZIP_ });
    fields.Add(new FieldDataString() { Name = "Account_number_#", Value = Account_number_ });
    fields.Add(new FieldDataDecimal() { Name = "Total_contributions_made_2018_#", Value = Total_contributions_made_2018_ });
    fields.Add(new FieldDataDecimal() { Name = "Archer_MSA_made_2018_#", Value = Archer_MSA_made_2018_ });
    fields.Add(new FieldDataDecimal() { Name = "FMV_#", Value = FMV_ });
    // The enum name is normalised before the NoSelection check, so both branches compare and emit
    // the same stripped text.
    if (StripLeadingUnderscore(Type_of_account_.ToString()).Equals("NoSelection"))
    {
        fields.Add(new FieldDataString() { Name = "Type_of_account_#", Value = "" });
    }
    else
    {
        fields.Add(new FieldDataString() { Name = "Type_of_account_#", Value = StripLeadingUnderscore(Type_of_account_.ToString()) });
    }
    fields.Add(new FieldDataDecimal() { Name = "Rollover_contributions_#", Value = Rollover_contributions_ });
    fields.Add(new FieldDataDecimal() { Name = "Total_contrib_2019_#", Value = Total_contrib_2019_ });
    // The combined lines are computed at this point from the formatter, so they reflect the values
    // set when the call is made.
    fields.Add(new FieldDataString() { Name = "TRUSTEES_city_state_country_zip_#", Value = TRUSTEES_city_state_country_zip_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_city_state_country_zip_#", Value = PARTICIPANTS_city_state_country_zip_ });
    fields.Add(new FieldDataString() { Name = "TRUSTEES_email_#", Value = TRUSTEES_email_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_email_#", Value = PARTICIPANTS_email_ });
    fields.Add(new FieldDataString() { Name = "PARTICIPANTS_phone_#", Value = PARTICIPANTS_phone_ });
    return fields;

}


/// <summary>
/// Removes the first character only when it is an underscore followed by a digit. "_5X" becomes
/// "5X", while "_A" and "X5" are returned unchanged.
/// </summary>
private string StripLeadingUnderscore(string value)
{
    // Strings shorter than two characters are returned at once. This check also keeps value[1]
    // from reading past the end.
    if (value.Length < 2) { return value;}
    if (value[0] == '_' && Char.IsDigit(value[1]))
    {
        return value.Substring(1);
    }
    return value;
}

    }
}
