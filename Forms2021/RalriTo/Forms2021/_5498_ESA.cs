/*
 * Holds one record's values as nullable properties, each string passed through Truncate when it is
 * set and again when it is read, and turns the record into either a list of named field values or
 * a validation summary. Validate clears the shared error list and runs the payer, recipient and
 * form checks that apply to this instance. Each check appends failures through ValidateTrue.
 * Validate then groups the failures by field name into a JSON-like string, which it returns with
 * Id in a ValidationResult. ToFieldData reads the same properties, plus two composed address
 * lines, into FieldData entries whose names end in '#'.
 */
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using LanviLor;
using FireFormValidations;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace RalriTo.Forms2021
{
    [FireFormInterfaces.FormYearAttribute(2021)]
	[FireFormInterfaces.FormTypeAttribute("5498-ESA")]
	[FireFormInterfaces.DataObject()]
	[FireFormInterfaces.DataOperationClass(typeof(_5498_ESA_DatabaseOperations))]
	public class _5498_ESA : FireFormInterfaces.Forms2021.I_5498_ESA, IId, IFormValidation
	{
		/// <summary>
		/// Backing fields hold values already passed through Truncate by the setters; the getters
		/// apply Truncate again, so a value stored here is capped on both paths.
		/// </summary>
		private string _Account_number_;
		private string _TRUSTEES_TIN_;
		private string _BENEFICIARYS_TIN_;
		private string _BENEFICIARYS_Name1_;
		private string _BENEFICIARYS_Name2_;
		private string _BENEFICIARYS_address_;
		private string _BENEFICIARYS_city_;
		private string _BENEFICIARYS_state_;
		private string _BENEFICIARYS_country_;
		private string _BENEFICIARYS_ZIP_;
		private string _TRUSTEES_name1_;
		private string _TRUSTEES_name2_;
		private string _TRUSTEES_address1_;
		private string _TRUSTEES_address2_;
		private string _TRUSTEES_city_;
		private string _TRUSTEES_state_;
		private string _TRUSTEES_country_code_;
		private string _TRUSTEES_ZIP_code_;
		private string _TRUSTEES_telephone_number_;
		private string _TRUSTEES_email_;
		private string _BENEFICIARYS_email_;
		private string _BENEFICIARYS_phone_;



		/// <summary>
		/// Empty, so StateFilingList always returns an empty list.
		/// </summary>
		private static readonly string[] StateFiling = new string[]{  };


		public List<string> StateFilingList()
		{
			// Copies the static array into a new List, so a caller that edits the result cannot
			// change StateFiling for other instances.
			return new List<string>(StateFiling);
		}

		/// <summary>
		/// Filled by ValidateTrue and ValidateFalse during a single Validate call; Validate clears
		/// it first, so results never carry over from an earlier call.
		/// </summary>
		private List<ValidatorResult> _formErrors = new List<ValidatorResult>();
		/// <summary>
		/// Validate clears isPayerValid or isRecipientValid only when a failing field's name is in
		/// one of these sets; a field in neither set marks only the whole form invalid.
		/// </summary>
		HashSet<string> _payerFields = new HashSet<string>();
		HashSet<string> _recipientFields = new HashSet<string>();

		public _5498_ESA()
		{
		}
		
		public long Id { get; set; }
		/// <summary>
		/// Null, true and false are all distinct values here, and ToFieldData passes the null state
		/// through unchanged.
		/// </summary>
		public bool? VOID_ { get; set; }
		public bool? CORRECTED_ { get; set; }

		public string Account_number_
		{
			// The ?. keeps a null value null instead of calling Truncate on it; the same pattern
			// appears in every string property below.
			get => _Account_number_?.Truncate(20);
			set => _Account_number_ = value?.Truncate(20);
		}

		/// <summary>
		/// Amount properties are stored as given, with no truncation or range check.
		/// </summary>
		public decimal? Coverdell_ESA_contributions_ { get; set; }
		public decimal? Rollover_contributions_ { get; set; }

		public string TRUSTEES_TIN_
		{
			get => _TRUSTEES_TIN_?.Truncate(11);
			set => _TRUSTEES_TIN_ = value?.Truncate(11);
		}

		public string BENEFICIARYS_TIN_
		{
			get => _BENEFICIARYS_TIN_?.Truncate(11);
			set => _BENEFICIARYS_TIN_ = value?.Truncate(11);
		}

		public string BENEFICIARYS_Name1_
		{
			get => _BENEFICIARYS_Name1_?.Truncate(40);
			set => _BENEFICIARYS_Name1_ = value?.Truncate(40);
		}

		public string BENEFICIARYS_Name2_
		{
			get => _BENEFICIARYS_Name2_?.Truncate(40);
			set => _BENEFICIARYS_Name2_ = value?.Truncate(40);
		}



		public string BENEFICIARYS_address_
		{
			get => _BENEFICIARYS_address_?.Truncate(40);
			set => _BENEFICIARYS_address_ = value?.Truncate(40);
		}

		public string BENEFICIARYS_city_
		{
			get => _BENEFICIARYS_city_?.Truncate(40);
			set => _BENEFICIARYS_city_ = value?.Truncate(40);
		}

		public string BENEFICIARYS_state_
		{
			get => _BENEFICIARYS_state_?.Truncate(23);
			set => _BENEFICIARYS_state_ = value?.Truncate(23);
		}

		/// <summary>
		/// Capped at 2, like TRUSTEES_country_code_, while the state properties allow 23 and the
		/// ZIP properties allow 15.
		/// </summary>
		public string BENEFICIARYS_country_
		{
			get => _BENEFICIARYS_country_?.Truncate(2);
			set => _BENEFICIARYS_country_ = value?.Truncate(2);
		}

		public string BENEFICIARYS_ZIP_
		{
			get => _BENEFICIARYS_ZIP_?.Truncate(15);
			set => _BENEFICIARYS_ZIP_ = value?.Truncate(15);
		}

		public string TRUSTEES_name1_
		{
			get => _TRUSTEES_name1_?.Truncate(40);
			set => _TRUSTEES_name1_ = value?.Truncate(40);
		}

		public string TRUSTEES_name2_
		{
			get => _TRUSTEES_name2_?.Truncate(40);
			set => _TRUSTEES_name2_ = value?.Truncate(40);
		}

		public string TRUSTEES_address1_
		{
			get => _TRUSTEES_address1_?.Truncate(40);
			set => _TRUSTEES_address1_ = value?.Truncate(40);
		}

		public string TRUSTEES_address2_
		{
			get => _TRUSTEES_address2_?.Truncate(40);
			set => _TRUSTEES_address2_ = value?.Truncate(40);
		}

		public string TRUSTEES_city_
		{
			get => _TRUSTEES_city_?.Truncate(40);
			set => _TRUSTEES_city_ = value?.Truncate(40);
		}

		public string TRUSTEES_state_
		{
			get => _TRUSTEES_state_?.Truncate(23);
			set => _TRUSTEES_state_ = value?.Truncate(23);
		}

		public string TRUSTEES_country_code_
		{
			get => _TRUSTEES_country_code_?.Truncate(2);
			set => _TRUSTEES_country_code_ = value?.Truncate(2);
		}

		public string TRUSTEES_ZIP_code_
		{
			get => _TRUSTEES_ZIP_code_?.Truncate(15);
			set => _TRUSTEES_ZIP_code_ = value?.Truncate(15);
		}

		public string TRUSTEES_telephone_number_
		{
			get => _TRUSTEES_telephone_number_?.Truncate(15);
			set => _TRUSTEES_telephone_number_ = value?.Truncate(15);
		}

		/// <summary>
		/// Read-only and computed on each access from the truncated trustee city, state, ZIP and
		/// country getters, so it always reflects their current values; the layout comes from
		/// CityStateZipCountryFormatter.Format.
		/// </summary>
		public string TRUSTEES_city_state_country_zip_
		{
			get
			{
				CityStateZipCountryFormatter format = new CityStateZipCountryFormatter();
				format.City = TRUSTEES_city_;
				format.State = TRUSTEES_state_;
				format.Zip = TRUSTEES_ZIP_code_;
				format.Country = TRUSTEES_country_code_;
				return format.Format();
			}
		}

		/// <summary>
		/// Built the same way as TRUSTEES_city_state_country_zip_, but from the beneficiary's city,
		/// state, ZIP and country.
		/// </summary>
		public string BENEFICIARYS_city_state_country_zip_
		{
			get
			{
				CityStateZipCountryFormatter format = new CityStateZipCountryFormatter();
				format.City = BENEFICIARYS_city_;
				format.State = BENEFICIARYS_state_;
				format.Zip = BENEFICIARYS_ZIP_;
				format.Country = BENEFICIARYS_country_;
				return format.Format();
			}
		}

		public string TRUSTEES_email_
		{
			get => _TRUSTEES_email_?.Truncate(250);
			set => _TRUSTEES_email_ = value?.Truncate(250);
		}

		public string BENEFICIARYS_email_
		{
			get => _BENEFICIARYS_email_?.Truncate(250);
			set => _BENEFICIARYS_email_ = value?.Truncate(250);
		}

		/// <summary>
		/// Capped at 14 characters, one fewer than TRUSTEES_telephone_number_.
		/// </summary>
		public string BENEFICIARYS_phone_
		{
			get => _BENEFICIARYS_phone_?.Truncate(14);
			set => _BENEFICIARYS_phone_ = value?.Truncate(14);
		}




		/// <summary>
		/// Returns an empty string for every input, so every payer and recipient error is recorded
		/// under the field name "" and grouped together in Validate.
		/// </summary>
		private string PayerToField(string payerFieldName)
		{
			return "";
		}
		private string RecipientToField(string recipientFieldName)
		{
			return "";
		}

		/// <summary>
		/// Example: with no failures the result string is "{  }" and isValid stays true. If one
		/// field fails both a required check and a format check, the result holds that field's two
		/// messages joined by '|', followed by a "form" entry listing every distinct message.
		/// </summary>
		public ValidationResult Validate()
		{
			// ValidateTrue only appends to the list, so clearing it here keeps a repeated Validate
			// call from reporting stale or duplicated errors.
			_formErrors.Clear();

			// The payer checks run only when this instance also implements IFireFormPayer, and the
			// recipient checks below only when it implements IFireFormRecipient.
			if (this is IFireFormPayer)
			{
				PayerValidation(this as IFireFormPayer);
			}

			if (this is IFireFormRecipient)
			{
				RecipientValidation(this as IFireFormRecipient);
			}

			FormValidation();

			// isValid starts true and becomes false as soon as any group of failures exists.
			bool isValid = true;
			bool isPayerValid = true;
			bool isRecipientValid = true;

			List<string> result = new List<string>();
			HashSet<string> errorMessages = new HashSet<string>();
			// Drops passing results and groups the failures by Field; each group keeps every
			// ValidatorResult recorded for that field name.
			var groups = _formErrors.Where(q => !q.IsValid).GroupBy(q => q.Field, (key, g) => new {
				field = key,
				validators = g.ToList(),
			});

			foreach (var group in groups)
			{
				isValid = false;
				var messages = new List<string>();
				// Both the Distinct call and the Contains test keep each message once per field,
				// so the same failure added twice shows up only once.
				foreach (var validator in group.validators.Distinct())
				{
					if (!messages.Contains(validator.Message))
					{
						messages.Add(validator.Message);
					}
					// errorMessages is a HashSet, so each message appears once in the form-level
					// summary even when several fields share it; the order of a HashSet's items is
					// not guaranteed.
					errorMessages.Add(validator.Message);
				}
				string messageString = String.Join("|", messages);
				if (_payerFields.Contains(group.field))
				{
					isPayerValid = false;
				}
				if (_recipientFields.Contains(group.field))
				{
					isRecipientValid = false;
				}
				// Field names and messages are placed between quotes as they are, without
				// escaping.
				result.Add($"\"{group.field}\":\"{messageString}\"");
			}
			if (!isPayerValid)
			{
				result.Add($"\"{"isPayerValid"}\":\"{"false"}\"");
			}
			if (!isRecipientValid)
			{
				result.Add($"\"{"isRecipientValid"}\":\"{"false"}\"");
			}
			// Empty when nothing failed, which is why the "form" entry is added only when the
			// joined string has content.
			string formMessageString = String.Join("|", errorMessages);
			if (formMessageString.Length > 0)
			{
				result.Add($"\"{"form"}\":\"{formMessageString}\"");
			}
			// Entries are joined by ", " inside braces, giving for example { "":"This field is
			// required.", "form":"This field is required." }.
			string resultString = "{ " + String.Join(", ", result) + " }";
			var returnResult = new ValidationResult(Id, isValid, resultString);

			return returnResult;
		}

		/// <summary>
		/// Does nothing; form-level checks would run here, after the payer and recipient checks.
		/// </summary>
		private void FormValidation()
		{
			return;
		}

		/// <summary>
		/// Each value gets a required check and, where one exists, a format check guarded by
		/// !IsEmpty(), so an empty value reports only "This field is required." and never a format
		/// message as well.
		/// </summary>
		void PayerValidation(IFireFormPayer payer)
		{
			ValidateTrue(payer.TinNumber.IsEmpty(), "This field is required.", PayerToField("TinNumber"));
			ValidateTrue(payer.Name.IsEmpty(), "This field is required.", PayerToField("Name"));
			// The |^$ alternative also lets an empty string match, although the !IsEmpty() guard
			// already skips empty names.
			ValidateTrue(!payer.Name.IsEmpty() && !payer.Name.IsMatch(@"^[a-zA-Z0-9,.&'\- ]*$|^$"), "Payer name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", PayerToField("Name"));
			ValidateTrue(payer.StreetAddress.IsEmpty(), "This field is required.", PayerToField("StreetAddress"));
			ValidateTrue(payer.Country.IsEmpty(), "This field is required.", PayerToField("Country"));
			// Payer country must be exactly US, while the recipient country below may be any code
			// in its list.
			ValidateTrue(!payer.Country.IsEmpty() && !payer.Country.IsMatch(@"^(US)$"), "Only US is accepted for Payer country.", PayerToField("Country"));
			ValidateTrue(payer.State.IsEmpty(), "This field is required.", PayerToField("State"));
			ValidateTrue(!payer.State.IsEmpty() && !payer.State.IsMatch(@"^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"), "Please enter a valid state code.", PayerToField("State"));
			ValidateTrue(payer.City.IsEmpty(), "This field is required.", PayerToField("City"));
			ValidateTrue(payer.PostalCode.IsEmpty(), "This field is required.", PayerToField("PostalCode"));
			// Accepts five digits, nine digits, or five digits, a hyphen and four digits: 12345,
			// 123456789 and 12345-6789 pass, and 1234 fails.
			ValidateTrue(!payer.PostalCode.IsEmpty() && !payer.PostalCode.IsMatch(@"^(\d{5})$|^(\d{9})$|^(\d{5})-(\d{4})$"), "Please enter a valid ZIP code.", PayerToField("PostalCode"));
			// Phone and email are optional and checked only when present; for example "(555)
			// 123-4567" and "5551234567" both match this pattern.
			ValidateTrue(!payer.PhoneNumber.IsEmpty() && !payer.PhoneNumber.IsMatch(@"^\(?\d{3}\)?-? *\d{3}-? *-?\d{4}$"), "Please enter a valid phone number.", PayerToField("PhoneNumber"));
			ValidateTrue(!payer.Email.IsEmpty() && !payer.Email.IsMatch(@"^.+@[a-zA-Z0-9-]+\.[a-zA-Z0-9-.]+$"), "Please enter a valid email.", PayerToField("Email"));
		}

		void RecipientValidation(IFireFormRecipient recipient)
		{
			// The recipient TIN is required except when this instance is an I_1095_B.
			if (!(this is I_1095_B))
				ValidateTrue(recipient.TinNumber.IsEmpty(), "This field is required.", RecipientToField("TinNumber"));
			// First name has no required check, only a format check when a value is given; last
			// name below has both.
			ValidateTrue(!recipient.FirstName.IsEmpty() && !recipient.FirstName.IsMatch(@"^[a-zA-Z0-9,.&'\- ]*$|^$"), "Recipient first name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", RecipientToField("FirstName"));
			ValidateTrue(recipient.LastName.IsEmpty(), "This field is required.", RecipientToField("LastName"));
			ValidateTrue(!recipient.LastName.IsEmpty() && !recipient.LastName.IsMatch(@"^[a-zA-Z0-9,.&'\- ]*$|^$"), "Recipient last name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", RecipientToField("LastName"));
			// The pattern allows any number of letters, with no length limit, even though the
			// message speaks of a single character.
			ValidateTrue(!recipient.MiddleName.IsEmpty() && !recipient.MiddleName.IsMatch(@"^[a-zA-Z]*$|^$"), "Recipient's Middle Initial may only contain 1 alpha character.", RecipientToField("MiddleName"));
			ValidateTrue(!recipient.Suffix.IsEmpty() && !recipient.Suffix.IsMatch(@"^[a-zA-Z0-9,.&'\- ]*$|^$"), "Recipient suffix may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.", RecipientToField("Suffix"));
			ValidateTrue(recipient.StreetAddress1.IsEmpty(), "This field is required.", RecipientToField("StreetAddress1"));
			ValidateTrue(recipient.Country.IsEmpty(), "This field is required.", RecipientToField("Country"));
			ValidateTrue(!recipient.Country.IsEmpty() && !recipient.Country.IsMatch(@"^(AF|AX|AL|AG|AQ|AN|AO|AV|AY|AC|AR|AM|AA|AT|AS|AU|AJ|BF|BA|FQ|BG|BB|BO|BE|BH|BN|BD|BT|BL|BK|BC|BV|BR|IO|VI|BX|BU|UV|BM|BY|CB|CM|CA|CV|CJ|CT|CD|CI|CH|KT|IP|CK|CO|CN|CF|CG|CW|CR|CS|IV|HR|CU|UC|CY|EZ|DA|DX|DJ|DO|DR|TT|EC|EG|ES|EK|ER|EN|ET|FK|FO|FM|FJ|FI|FR|FP|FS|GB|GA|GG|GM|GH|GI|GR|GL|GJ|GQ|GT|GK|GV|PU|GY|HA|HM|VT|HO|HK|HQ|HU|IC|IN|ID|IR|IZ|EI|IS|IT|JM|JN|JA|DQ|JE|JQ|JO|KZ|KE|KQ|KR|KN|KS|KV|KU|KG|LA|LG|LE|LT|LI|LY|LS|LH|LU|MC|MK|MA|MI|MY|MV|ML|MT|IM|RM|MR|MP|MF|MX|MQ|MD|MN|MG|MJ|MH|MO|MZ|WA|NR|BQ|NP|NL|NC|NZ|NU|NG|NI|NE|NF|CQ|NO|MU|OC|PK|PS|LQ|PM|PP|PF|PA|PE|RP|PC|PL|PO|RQ|QA|RO|RS|RW|TB|RN|WS|SM|TP|SA|SG|RI|SE|SL|SN|NN|LO|SI|BP|SO|SF|SX|SP|PG|CE|SH|SC|ST|SB|VC|SU|NS|SV|WZ|SW|SZ|SY|TW|TI|TZ|TH|TO|TL|TN|TD|TS|TU|TX|TK|TV|UG|UP|AE|UK|US|UY|UZ|NH|VE|VM|VQ|WQ|WF|WI|YM|ZA|ZI)$"), "Please enter a valid country code.", RecipientToField("Country"));
			ValidateTrue(recipient.State.IsEmpty(), "This field is required.", RecipientToField("State"));
			// The state code list is enforced only when IsEqual reports the country as US; other
			// countries just need a non-empty state.
			ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.State.IsEmpty() && !recipient.State.IsMatch(@"^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$"), "Please enter a valid state code.", RecipientToField("State"));
			ValidateTrue(recipient.City.IsEmpty(), "This field is required.", RecipientToField("City"));
			ValidateTrue(recipient.PostalCode.IsEmpty(), "This field is required.", RecipientToField("PostalCode"));
			// The ZIP format is enforced only for US recipients; other countries just need a
			// non-empty postal code.
			ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US") && !recipient.PostalCode.IsEmpty() && !recipient.PostalCode.IsMatch(@"^(\d{5})$|^(\d{9})$|^(\d{5})-(\d{4})$"), "Please enter a valid ZIP code.", RecipientToField("PostalCode"));
			ValidateTrue(!recipient.PhoneNumber.IsEmpty() && !recipient.PhoneNumber.IsMatch(@"^\(?\d{3}\)?-? *\d{3}-? *-?\d{4}$"), "Please enter a valid phone number.", RecipientToField("PhoneNumber"));
			ValidateTrue(!recipient.Email.IsEmpty() && !recipient.Email.IsMatch(@"^.+@[a-zA-Z0-9-]+\.[a-zA-Z0-9-.]+$"), "Please enter a valid email.", RecipientToField("Email"));
		}

		/// <summary>
		/// Records one failed ValidatorResult for each name in fields when the condition is true.
		/// Passing no names records nothing, and passing several records the same message under
		/// each name.
		/// </summary>
		void ValidateTrue(bool trueExpression, string message, params string[] fields)
		{
			if (trueExpression)
			{
				foreach(string field in fields)
				{
					_formErrors.Add(new ValidatorResult(false, message, field));
				}
			}
		}

		/// <summary>
		/// The inverse of ValidateTrue: it records a failure when the condition is false.
		/// </summary>
		void ValidateFalse(bool falseExpression, string message, params string[] fields)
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
		/// Produces a fixed, ordered list with one entry per property, plus the two composed
		/// address lines. Each entry is named after its property with '#' appended, and the values
		/// are read through the getters, so they are truncated and may be null.
		/// </summary>
		public List<FieldData> ToFieldData()
		{
			var FieldDataList = new List<FieldData>();
			FieldDataList.Add(new LanviLor.FieldDataBool() { Name = "VOID_#", Value = this.VOID_ });
			FieldDataList.Add(new LanviLor.FieldDataBool() { Name = "CORRECTED_#", Value = this.CORRECTED_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "Account_number_#", Value = this.Account_number_ });
			FieldDataList.Add(new LanviLor.FieldDataDecimal() { Name = "Coverdell_ESA_contributions_#", Value = this.Coverdell_ESA_contributions_ });
			FieldDataList.Add(new LanviLor.FieldDataDecimal() { Name = "Rollover_contributions_#", Value = this.Rollover_contributions_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_TIN_#", Value = this.TRUSTEES_TIN_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_TIN_#", Value = this.BENEFICIARYS_TIN_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_Name1_#", Value = this.BENEFICIARYS_Name1_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_Name2_#", Value = this.BENEFICIARYS_Name2_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_address_#", Value = this.BENEFICIARYS_address_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_city_#", Value = this.BENEFICIARYS_city_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_state_#", Value = this.BENEFICIARYS_state_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_country_#", Value = this.BENEFICIARYS_country_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_ZIP_#", Value = this.BENEFICIARYS_ZIP_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_name1_#", Value = this.TRUSTEES_name1_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_name2_#", Value = this.TRUSTEES_name2_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_address1_#", Value = this.TRUSTEES_address1_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_address2_#", Value = this.TRUSTEES_address2_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_city_#", Value = this.TRUSTEES_city_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_state_#", Value = this.TRUSTEES_state_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_country_code_#", Value = this.TRUSTEES_country_code_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_ZIP_code_#", Value = this.TRUSTEES_ZIP_code_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_telephone_number_#", Value = this.TRUSTEES_telephone_number_ });
			// The composed trustee line is computed when this list is built, so it matches the
			// trustee values listed just before it.
			FieldDataList.Add(new LanviLor.FieldDataString
			{
				Name = "TRUSTEES_city_state_country_zip_#",
				Value = TRUSTEES_city_state_country_zip_
			});

			FieldDataList.Add(new LanviLor.FieldDataString
			{
				Name = "BENEFICIARYS_city_state_country_zip_#",
				Value = BENEFICIARYS_city_state_country_zip_
			});

			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "TRUSTEES_email_#", Value = this.TRUSTEES_email_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_email_#", Value = this.BENEFICIARYS_email_ });
			FieldDataList.Add(new LanviLor.FieldDataString() { Name = "BENEFICIARYS_phone_#", Value = this.BENEFICIARYS_phone_ });

			return FieldDataList;
		}

		/// <summary>
		/// Removes a leading underscore only when a digit follows it. For example, "_5498" becomes
		/// "5498", while "_ab" and a one-character "_" are returned unchanged.
		/// </summary>
		private string StripLeadingUnderscore(string value)
		{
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
