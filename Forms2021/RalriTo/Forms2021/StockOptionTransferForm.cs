/*
 * Holds one 2021 form 3921 record as length-limited text, nullable flags, dates and amounts, and
 * validates it and exports it as named field values. Validate clears the shared error list, fills
 * it through the payer, recipient and form checks, then groups the failures by field into a
 * brace-wrapped string of quoted key/value pairs. ToFieldData reads every value through its
 * property getter, so exported values carry the same length limits as the setters.
 */
using System;
using System.Collections.Generic;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using LanviLor;
using FireFormValidations;
using System.Linq;

namespace RalriTo.Forms2021
{
	/// <summary>
	/// The attributes tie the class to year 2021, form type "3921" and Form3921DatabaseOperations.
	/// The class implements IForm3921Record, IId and IFormValidation.
	/// </summary>
	[FormYear( 2021 )]
	[FormType( "3921" )]
	[DataObject(  )]
	[DataOperationClass( typeof( Form3921DatabaseOperations ) )]
	public class StockOptionTransferForm: IForm3921Record, IId, IFormValidation
	{
		//START Properties
		public long Id { get; set; }
		public bool? VOID_ { get; set; }
		/// <summary>
		/// Each string property below keeps a private backing field and passes the value through
		/// Truncate with the same limit in both the setter and the getter. The null-conditional
		/// operator lets null be stored and returned as null.
		/// </summary>
		private string _TRANSFERORS_phone_;
		public string TRANSFERORS_phone_
		{
			get{ return _TRANSFERORS_phone_?.Truncate( 14 ); }
			set{ _TRANSFERORS_phone_ = value?.Truncate( 14 ); }
		}
		public bool? CORRECTED_ { get; set; }
		private string _TRANSFERORS_Name1_;
		public string TRANSFERORS_Name1_
		{
			get{ return _TRANSFERORS_Name1_?.Truncate( 40 ); }
			set{ _TRANSFERORS_Name1_ = value?.Truncate( 40 ); }
		}
		private string _TRANSFERORS_address_1_;
		public string TRANSFERORS_address_1_
		{
			get{ return _TRANSFERORS_address_1_?.Truncate( 40 ); }
			set{ _TRANSFERORS_address_1_ = value?.Truncate( 40 ); }
		}
		private string _TRANSFERORS_address_2_;
		public string TRANSFERORS_address_2_
		{
			get{ return _TRANSFERORS_address_2_?.Truncate( 40 ); }
			set{ _TRANSFERORS_address_2_ = value?.Truncate( 40 ); }
		}
		private string _TRANSFERORS_city_;
		public string TRANSFERORS_city_
		{
			get{ return _TRANSFERORS_city_?.Truncate( 40 ); }
			set{ _TRANSFERORS_city_ = value?.Truncate( 40 ); }
		}
		private string _TRANSFERORS_country_code_;
		public string TRANSFERORS_country_code_
		{
			get{ return _TRANSFERORS_country_code_?.Truncate( 2 ); }
			set{ _TRANSFERORS_country_code_ = value?.Truncate( 2 ); }
		}
		private string _TRANSFERORS_ZIP_code_;
		public string TRANSFERORS_ZIP_code_
		{
			get{ return _TRANSFERORS_ZIP_code_?.Truncate( 15 ); }
			set{ _TRANSFERORS_ZIP_code_ = value?.Truncate( 15 ); }
		}
		private string _TRANSFERORS_TIN_;
		public string TRANSFERORS_TIN_
		{
			get{ return _TRANSFERORS_TIN_?.Truncate( 11 ); }
			set{ _TRANSFERORS_TIN_ = value?.Truncate( 11 ); }
		}
		private string _EMPLOYEES_TIN_;
		public string EMPLOYEES_TIN_
		{
			get{ return _EMPLOYEES_TIN_?.Truncate( 11 ); }
			set{ _EMPLOYEES_TIN_ = value?.Truncate( 11 ); }
		}
		private string _EMPLOYEES_Name1_;
		public string EMPLOYEES_Name1_
		{
			get{ return _EMPLOYEES_Name1_?.Truncate( 40 ); }
			set{ _EMPLOYEES_Name1_ = value?.Truncate( 40 ); }
		}
		private string _EMPLOYEES_Name2_;
		public string EMPLOYEES_Name2_
		{
			get{ return _EMPLOYEES_Name2_?.Truncate( 40 ); }
			set{ _EMPLOYEES_Name2_ = value?.Truncate( 40 ); }
		}
		private string _EMPLOYEES_address_1_;
		public string EMPLOYEES_address_1_
		{
			get{ return _EMPLOYEES_address_1_?.Truncate( 40 ); }
			set{ _EMPLOYEES_address_1_ = value?.Truncate( 40 ); }
		}
		private string _EMPLOYEES_city_;
		public string EMPLOYEES_city_
		{
			get{ return _EMPLOYEES_city_?.Truncate( 40 ); }
			set{ _EMPLOYEES_city_ = value?.Truncate( 40 ); }
		}
		private string _EMPLOYEES_state_;
		public string EMPLOYEES_state_
		{
			get{ return _EMPLOYEES_state_?.Truncate( 23 ); }
			set{ _EMPLOYEES_state_ = value?.Truncate( 23 ); }
		}
		private string _EMPLOYEES_country_;
		public string EMPLOYEES_country_
		{
			get{ return _EMPLOYEES_country_?.Truncate( 2 ); }
			set{ _EMPLOYEES_country_ = value?.Truncate( 2 ); }
		}
		private string _EMPLOYEES_ZIP_;
		public string EMPLOYEES_ZIP_
		{
			get{ return _EMPLOYEES_ZIP_?.Truncate( 15 ); }
			set{ _EMPLOYEES_ZIP_ = value?.Truncate( 15 ); }
		}
		/// <summary>
		/// The dates and amounts are nullable and have no length limit, so null means no value was
		/// entered rather than zero or a default date.
		/// </summary>
		public DateTime? Date_option_granted_ { get; set; }
		public DateTime? Date_option_exercised_ { get; set; }
		public decimal? Exercise_price_PerShare_ { get; set; }
		public decimal? FMV_PerShare_exercise_date_ { get; set; }
		/// <summary>
		/// The share count is stored as text limited to 8, not as a number.
		/// </summary>
		private string _No_shares_transferred_;
		public string No_shares_transferred_
		{
			get{ return _No_shares_transferred_?.Truncate( 8 ); }
			set{ _No_shares_transferred_ = value?.Truncate( 8 ); }
		}
		private string _Other_than_transferor_info_;
		public string Other_than_transferor_info_
		{
			get{ return _Other_than_transferor_info_?.Truncate( 120 ); }
			set{ _Other_than_transferor_info_ = value?.Truncate( 120 ); }
		}
		private string _Account_number_;
		public string Account_number_
		{
			get{ return _Account_number_?.Truncate( 20 ); }
			set{ _Account_number_ = value?.Truncate( 20 ); }
		}
		private string _TRANSFERORS_telephone_number_;
		public string TRANSFERORS_telephone_number_
		{
			get{ return _TRANSFERORS_telephone_number_?.Truncate( 23 ); }
			set{ _TRANSFERORS_telephone_number_ = value?.Truncate( 23 ); }
		}
		private string _TRANSFERORS_state_;
		public string TRANSFERORS_state_
		{
			get{ return _TRANSFERORS_state_?.Truncate( 23 ); }
			set{ _TRANSFERORS_state_ = value?.Truncate( 23 ); }
		}
		/// <summary>
		/// The list of state filings is empty, so StateFilingList always returns an empty list.
		/// </summary>
		private static readonly string[] StateFiling = new string[]
		{
		};
		public List<string> StateFilingList()
		{
			// Returns a new list each call, so a caller that changes it does not change the static
			// array.
			return new List<string>( StateFiling );
		}
		public string TRANSFERORS_city_state_country_zip
		{
			get
			{
				// Computed on every read from the limited city, state, ZIP and country getters. It
				// has no setter or backing field, so it cannot be assigned.
				var cityStateZip = new CityStateZipCountryFormatter
				{
					City = TRANSFERORS_city_,
					State = TRANSFERORS_state_,
					Zip = TRANSFERORS_ZIP_code_,
					Country = TRANSFERORS_country_code_
				};
				return cityStateZip.Format();
			}
		}
		public string EMPLOYEES_city_state_country_zip
		{
			get
			{
				// The employee counterpart of the transferor line above, built from the EMPLOYEES_
				// city, state, ZIP and country properties.
				var cityStateZip = new CityStateZipCountryFormatter
				{
					City = EMPLOYEES_city_,
					State = EMPLOYEES_state_,
					Zip = EMPLOYEES_ZIP_,
					Country = EMPLOYEES_country_
				};
				return cityStateZip.Format();
			}
		}
		private string _TRANSFERORS_email_;
		public string TRANSFERORS_email_
		{
			get{ return _TRANSFERORS_email_?.Truncate( 250 ); }
			set{ _TRANSFERORS_email_ = value?.Truncate( 250 ); }
		}
		private string _EMPLOYEES_email_;
		public string EMPLOYEES_email_
		{
			get{ return _EMPLOYEES_email_?.Truncate( 250 ); }
			set{ _EMPLOYEES_email_ = value?.Truncate( 250 ); }
		}
		private string _EMPLOYEES_phone_;
		public string EMPLOYEES_phone_
		{
			get{ return _EMPLOYEES_phone_?.Truncate( 14 ); }
			set{ _EMPLOYEES_phone_ = value?.Truncate( 14 ); }
		}
		//END Properties

		private List<ValidatorResult> _formErrors = new List<ValidatorResult>();
		/// <summary>
		/// Field names whose failures would mark the payer or recipient side as invalid in
		/// Validate. Both sets start empty.
		/// </summary>
		private HashSet<string> _payerFields = new HashSet<string> {  };
		private HashSet<string> _recipientFields = new HashSet<string> {  };

		//START To Field Transforms
		private string PayerToField( string payerFieldName )
		{
			// The switch has only a default branch, so every payer field name maps to the empty
			// string and all payer errors share the key "".
			switch ( payerFieldName )
			{
				default:
					return "";
			}
		}

		private string RecipientToField( string recipientFieldName )
		{
			// As with PayerToField, every recipient field name maps to "", so recipient errors
			// share the key "" with payer errors.
			switch ( recipientFieldName )
			{
				default:
					return "";
			}
		}
		//END To Field Transforms

		//START Validation
		public ValidationResult Validate()
		{
			// Clearing first keeps errors from an earlier Validate call from adding to this one.
			_formErrors.Clear();
			// The as cast gives null when this instance does not implement IFireFormPayer, and
			// then the payer checks are skipped. The recipient checks below use the same test.
			var payer = this as IFireFormPayer;
			if ( payer != null )
			{
				PayerValidation( payer );
			}
			var recipient = this as IFireFormRecipient;
			if ( recipient != null )
			{
				RecipientValidation( recipient );
			}
			FormValidation();
			var valid = true;
			var isPayerValid = true;
			var isRecipientValid = true;
			List<string> fieldResults = new List<string>();
			HashSet<string> _validateResults = new HashSet<string>();
			// Only failed results are kept, grouped by their Field string. Example: an empty payer
			// name and an empty recipient city both carry Field "", so they form one group.
			var invalids = _formErrors.Where(q => !q.IsValid)
				.GroupBy(q => q.Field, (key, g) => new { Field = key, Validators = g.ToList() });
			foreach ( var group in invalids )
			{
				valid = false;
				List<string> messages = new List<string>();
				// Repeated messages are dropped within a field. In the example, the two "This
				// field is required." results give one message for key "".
				foreach ( var validatorResult in group.Validators.Distinct() )
				{
					if ( !messages.Contains( validatorResult.Message ) )
					{
						messages.Add( validatorResult.Message );
					}
					// Every message also goes into a form-wide set, so the "form" entry lists each
					// distinct message once across all fields.
					_validateResults.Add( validatorResult.Message );
				}
				var joinedMessages = String.Join( "|", messages );
				// Both field sets are empty, so neither flag is ever cleared here.
				if ( _payerFields.Contains( group.Field ) )
				{
					isPayerValid = false;
				}
				if ( _recipientFields.Contains( group.Field ) )
				{
					isRecipientValid = false;
				}
				// The field name and its |-joined messages are written between double quotes
				// exactly as they are, giving "":"This field is required." in the example.
				fieldResults.Add( $"\"{group.Field}\":\"{joinedMessages}\"" );
			}
			if ( !isPayerValid )
			{
				fieldResults.Add( $"\"{"isPayerValid"}\":\"{"false"}\"" );
			}
			if ( !isRecipientValid )
			{
				fieldResults.Add( $"\"{"isRecipientValid"}\":\"{"false"}\"" );
			}
			// The form-wide messages are joined with | in the set's enumeration order. The "form"
			// pair is added only when at least one failure occurred.
			var results = String.Join( "|", _validateResults );
			if ( results.Length > 0 )
			{
				fieldResults.Add( $"\"{"form"}\":\"{results}\"" );
			}
			// With no failures the result is "{  }" and valid stays true. Any failure makes valid
			// false.
			var jsonResults = "{ " + string.Join( ", ", fieldResults ) + " }";
			return new ValidationResult( Id, valid, jsonResults );
		}

		private void FormValidation()
		{
		}

		/// <summary>
		/// Failures are recorded rather than thrown, and every check runs, so one field can collect
		/// several messages.
		/// </summary>
		private void PayerValidation( IFireFormPayer payer )
		{
			ValidateTrue( payer.TinNumber.IsEmpty(),
						  "This field is required.",
						  PayerToField( "TinNumber" ) );
			ValidateTrue( payer.Name.IsEmpty(),
						  "This field is required.",
						  PayerToField( "Name" ) );
			// The format check runs only on a non-empty name and allows letters, digits, space,
			// comma, period, ampersand, apostrophe and hyphen. "A&B Co." passes, and a name
			// containing "#" fails.
			ValidateTrue( !payer.Name.IsEmpty()
&& !payer.Name.IsMatch( "^[a-zA-Z0-9,.&'\\- ]*$|^$" ),
						  "Payer name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
						  PayerToField( "Name" ) );
			ValidateTrue( payer.StreetAddress.IsEmpty(),
						  "This field is required.",
						  PayerToField( "StreetAddress" ) );
			ValidateTrue( payer.Country.IsEmpty(),
						  "This field is required.",
						  PayerToField( "Country" ) );
			// A non-empty payer country must be exactly "US". Any other code fails, even when the
			// state and ZIP look valid.
			ValidateTrue( !payer.Country.IsEmpty()
&& !payer.Country.IsMatch( "^(US)$" ),
						  "Only US is accepted for Payer country.",
						  PayerToField( "Country" ) );
			ValidateTrue( payer.State.IsEmpty(),
						  "This field is required.",
						  PayerToField( "State" ) );
			// A non-empty payer state must be one of the listed two-letter codes. An empty state
			// is covered only by the required check above.
			ValidateTrue( !payer.State.IsEmpty()
&& !payer.State.IsMatch( "^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$" ),
						  "Please enter a valid state code.",
						  PayerToField( "State" ) );
			ValidateTrue( payer.City.IsEmpty(),
						  "This field is required.",
						  PayerToField( "City" ) );
			ValidateTrue( payer.PostalCode.IsEmpty(),
						  "This field is required.",
						  PayerToField( "PostalCode" ) );
			// Accepts five digits, nine digits, or five digits, a hyphen and four digits. "12345",
			// "123456789" and "12345-6789" pass, while "1234" and "12345-678" fail.
			ValidateTrue( !payer.PostalCode.IsEmpty()
&& !payer.PostalCode.IsMatch( "^(\\d{5})$|^(\\d{9})$|^(\\d{5})-(\\d{4})$" ),
						  "Please enter a valid ZIP code.",
						  PayerToField( "PostalCode" ) );
			// The phone number is optional and is checked only when present. Optional parentheses
			// around the first three digits and optional hyphens or spaces between groups are
			// allowed, so "(123) 456-7890" and "1234567890" both pass.
			ValidateTrue( !payer.PhoneNumber.IsEmpty()
&& !payer.PhoneNumber.IsMatch( "^\\(?\\d{3}\\)?-? *\\d{3}-? *-?\\d{4}$" ),
						  "Please enter a valid phone number.",
						  PayerToField( "PhoneNumber" ) );
			ValidateTrue( !payer.Email.IsEmpty()
&& !payer.Email.IsMatch( "^.+@[a-zA-Z0-9-]+\\.[a-zA-Z0-9-.]+$" ),
						  "Please enter a valid email.",
						  PayerToField( "Email" ) );
		}

		private void RecipientValidation( IFireFormRecipient recipient )
		{
			// The recipient TIN is required only when this instance does not implement
			// IRecipientForm1095B.
			if ( !(this is IRecipientForm1095B) )
			{
				ValidateTrue( recipient.TinNumber.IsEmpty(),
							  "This field is required.",
							  RecipientToField( "TinNumber" ) );
			}
			// First name has no required check, only a character check when it is present.
			ValidateTrue( !recipient.FirstName.IsEmpty()
&& !recipient.FirstName.IsMatch( "^[a-zA-Z0-9,.&'\\- ]*$|^$" ),
						  "Recipient first name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
						  RecipientToField( "FirstName" ) );
			ValidateTrue( recipient.LastName.IsEmpty(),
						  "This field is required.",
						  RecipientToField( "LastName" ) );
			ValidateTrue( !recipient.LastName.IsEmpty()
&& !recipient.LastName.IsMatch( "^[a-zA-Z0-9,.&'\\- ]*$|^$" ),
						  "Recipient last name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
						  RecipientToField( "LastName" ) );
			// A non-empty middle name must consist only of letters. Digits, spaces or punctuation
			// cause this message.
			ValidateTrue( !recipient.MiddleName.IsEmpty()
&& !recipient.MiddleName.IsMatch( "^[a-zA-Z]*$|^$" ),
						  "Recipient's Middle Initial may only contain 1 alpha character.",
						  RecipientToField( "MiddleName" ) );
			ValidateTrue( !recipient.Suffix.IsEmpty()
&& !recipient.Suffix.IsMatch( "^[a-zA-Z0-9,.&'\\- ]*$|^$" ),
						  "Recipient suffix may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
						  RecipientToField( "Suffix" ) );
			ValidateTrue( recipient.StreetAddress1.IsEmpty(),
						  "This field is required.",
						  RecipientToField( "StreetAddress1" ) );
			ValidateTrue( recipient.Country.IsEmpty(),
						  "This field is required.",
						  RecipientToField( "Country" ) );
			// A non-empty recipient country must be one of the listed two-letter codes. Unlike the
			// payer, non-US codes are accepted.
			ValidateTrue( !recipient.Country.IsEmpty()
&& !recipient.Country.IsMatch( "^(AF|AX|AL|AG|AQ|AN|AO|AV|AY|AC|AR|AM|AA|AT|AS|AU|AJ|BF|BA|FQ|BG|BB|BO|BE|BH|BN|BD|BT|BL|BK|BC|BV|BR|IO|VI|BX|BU|UV|BM|BY|CB|CM|CA|CV|CJ|CT|CD|CI|CH|KT|IP|CK|CO|CN|CF|CG|CW|CR|CS|IV|HR|CU|UC|CY|EZ|DA|DX|DJ|DO|DR|TT|EC|EG|ES|EK|ER|EN|ET|FK|FO|FM|FJ|FI|FR|FP|FS|GB|GA|GG|GM|GH|GI|GR|GL|GJ|GQ|GT|GK|GV|PU|GY|HA|HM|VT|HO|HK|HQ|HU|IC|IN|ID|IR|IZ|EI|IS|IT|JM|JN|JA|DQ|JE|JQ|JO|KZ|KE|KQ|KR|KN|KS|KV|KU|KG|LA|LG|LE|LT|LI|LY|LS|LH|LU|MC|MK|MA|MI|MY|MV|ML|MT|IM|RM|MR|MP|MF|MX|MQ|MD|MN|MG|MJ|MH|MO|MZ|WA|NR|BQ|NP|NL|NC|NZ|NU|NG|NI|NE|NF|CQ|NO|MU|OC|PK|PS|LQ|PM|PP|PF|PA|PE|RP|PC|PL|PO|RQ|QA|RO|RS|RW|TB|RN|WS|SM|TP|SA|SG|RI|SE|SL|SN|NN|LO|SI|BP|SO|SF|SX|SP|PG|CE|SH|SC|ST|SB|VC|SU|NS|SV|WZ|SW|SZ|SY|TW|TI|TZ|TH|TO|TL|TN|TD|TS|TU|TX|TK|TV|UG|UP|AE|UK|US|UY|UZ|NH|VE|VM|VQ|WQ|WF|WI|YM|ZA|ZI)$" ),
						  "Please enter a valid country code.",
						  RecipientToField( "Country" ) );
			// State is required for every recipient country, but its format is checked only in the
			// US-only rule that follows.
			ValidateTrue( recipient.State.IsEmpty(),
						  "This field is required.",
						  RecipientToField( "State" ) );
			// State codes are checked only when the country equals "US". For any other country,
			// any non-empty state passes.
			ValidateTrue( !recipient.Country.IsEmpty()
&& recipient.Country.IsEqual( "US" )
&& !recipient.State.IsEmpty()
&& !recipient.State.IsMatch( "^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$" ),
						  "Please enter a valid state code.",
						  RecipientToField( "State" ) );
			ValidateTrue( recipient.City.IsEmpty(),
						  "This field is required.",
						  RecipientToField( "City" ) );
			ValidateTrue( recipient.PostalCode.IsEmpty(),
						  "This field is required.",
						  RecipientToField( "PostalCode" ) );
			// The ZIP format is checked only for US recipients, so foreign postal codes of any
			// shape pass once they are non-empty.
			ValidateTrue( !recipient.Country.IsEmpty()
&& recipient.Country.IsEqual( "US" )
&& !recipient.PostalCode.IsEmpty()
&& !recipient.PostalCode.IsMatch( "^(\\d{5})$|^(\\d{9})$|^(\\d{5})-(\\d{4})$" ),
						  "Please enter a valid ZIP code.",
						  RecipientToField( "PostalCode" ) );
			ValidateTrue( !recipient.PhoneNumber.IsEmpty()
&& !recipient.PhoneNumber.IsMatch( "^\\(?\\d{3}\\)?-? *\\d{3}-? *-?\\d{4}$" ),
						  "Please enter a valid phone number.",
						  RecipientToField( "PhoneNumber" ) );
			ValidateTrue( !recipient.Email.IsEmpty()
&& !recipient.Email.IsMatch( "^.+@[a-zA-Z0-9-]+\\.[a-zA-Z0-9-.]+$" ),
						  "Please enter a valid email.",
						  RecipientToField( "Email" ) );
		}

		/// <summary>
		/// Adds one failed result for each field name passed when the condition is true. With no
		/// field names, nothing is recorded even when the condition holds.
		/// </summary>
		private void ValidateTrue( bool trueExpression, string message, params string[] fields )
		{
			if ( trueExpression )
			{
				foreach ( var field in fields )
				{
					_formErrors.Add( new ValidatorResult( false, message, field ) );
				}
			}
		}

		/// <summary>
		/// The inverse of ValidateTrue: failures are recorded when the expression is false.
		/// </summary>
		private void ValidateFalse( bool falseExpression, string message, params string[] fields )
		{
			if ( !falseExpression )
			{
				foreach ( var field in fields )
				{
					_formErrors.Add( new ValidatorResult( false, message, field ) );
				}
			}
		}
		//END Validation

		//START To Field Data
		public List<FieldData> ToFieldData()
		{
			// Builds a new list on each call, in the same order as the properties are declared.
			// The wrapper type matches the property type: Bool for flags, Date for dates, Decimal
			// for amounts and String for text.
			return new List<FieldData>
			{
				new FieldDataBool
				{
					// Each entry name is the property name followed by "#". The two combined
					// address lines have no extra underscore before the "#".
					Name = "VOID_#",
					Value = VOID_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_phone_#",
					Value = TRANSFERORS_phone_
				},
				new FieldDataBool
				{
					Name = "CORRECTED_#",
					Value = CORRECTED_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_Name1_#",
					Value = TRANSFERORS_Name1_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_address_1_#",
					Value = TRANSFERORS_address_1_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_address_2_#",
					Value = TRANSFERORS_address_2_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_city_#",
					Value = TRANSFERORS_city_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_country_code_#",
					Value = TRANSFERORS_country_code_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_ZIP_code_#",
					Value = TRANSFERORS_ZIP_code_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_TIN_#",
					Value = TRANSFERORS_TIN_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_TIN_#",
					Value = EMPLOYEES_TIN_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_Name1_#",
					Value = EMPLOYEES_Name1_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_Name2_#",
					Value = EMPLOYEES_Name2_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_address_1_#",
					Value = EMPLOYEES_address_1_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_city_#",
					Value = EMPLOYEES_city_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_state_#",
					Value = EMPLOYEES_state_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_country_#",
					Value = EMPLOYEES_country_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_ZIP_#",
					Value = EMPLOYEES_ZIP_
				},
				new FieldDataDate
				{
					Name = "Date_option_granted_#",
					Value = Date_option_granted_
				},
				new FieldDataDate
				{
					Name = "Date_option_exercised_#",
					Value = Date_option_exercised_
				},
				new FieldDataDecimal
				{
					Name = "Exercise_price_PerShare_#",
					Value = Exercise_price_PerShare_
				},
				new FieldDataDecimal
				{
					Name = "FMV_PerShare_exercise_date_#",
					Value = FMV_PerShare_exercise_date_
				},
				new FieldDataString
				{
					Name = "No_shares_transferred_#",
					Value = No_shares_transferred_
				},
				new FieldDataString
				{
					Name = "Other_than_transferor_info_#",
					Value = Other_than_transferor_info_
				},
				new FieldDataString
				{
					Name = "Account_number_#",
					Value = Account_number_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_telephone_number_#",
					Value = TRANSFERORS_telephone_number_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_state_#",
					Value = TRANSFERORS_state_
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_city_state_country_zip#",
					Value = TRANSFERORS_city_state_country_zip
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_city_state_country_zip#",
					Value = EMPLOYEES_city_state_country_zip
				},
				new FieldDataString
				{
					Name = "TRANSFERORS_email_#",
					Value = TRANSFERORS_email_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_email_#",
					Value = EMPLOYEES_email_
				},
				new FieldDataString
				{
					Name = "EMPLOYEES_phone_#",
					Value = EMPLOYEES_phone_
				}
			};
		}

		/// <summary>
		/// Removes a leading underscore only when a digit follows it. "_1ABC" becomes "1ABC", while
		/// "_ABC" and "_" are returned unchanged. A null value throws on the Length read.
		/// </summary>
		private string StripLeadingUnderscore( string value )
		{
			if ( value.Length >= 2 )
			{
				if ( value[ 0 ] == '_' && char.IsDigit( value[ 1 ] ) )
				{
					return value.Substring( 1 );
				}
			}
			return value;
		}
		//END To Field Data
	}
}
