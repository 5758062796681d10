/*
 * Checks the payer and recipient of this W_2C form and records each problem as a failed
 * ValidatorResult in _formErrors, tagged with the field name built by PayerToField or
 * RecipientToField. Every check runs whether or not an earlier one failed, so one call can report
 * several errors. Each field usually gets two checks: "required" fires only when the value is
 * empty, and the format check fires only when it is not. Because of that, one field yields at most
 * one of the two messages.
 */
using System.Data.SqlClient;

using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using FireFormValidations;

namespace RalriTo.Forms2021
{
	public partial class W_2C : IW_2C
	{
		#region FormValidations
		/// <summary>
		/// The second alternative ^$ lets an empty string match. For example, "O'Neil &amp; Co."
		/// matches, while a value containing '#' does not.
		/// </summary>
		private const string AllNameChars = @"^[a-zA-Z0-9,.&'\- ]*$|^$";
		private const string AlphaChars = @"^[a-zA-Z]*$|^$";
		/// <summary>
		/// Anchored on both ends, so the whole value must be exactly "US"; "USA" fails.
		/// </summary>
		private const string USCountryCode = @"^(US)$";
		/// <summary>
		/// The ^( ... )$ anchors make the value match only when it equals a single listed
		/// two-letter code, not when it merely contains one.
		/// </summary>
		private const string USStateTwoLetterCode = @"^(AL|AK|AZ|AR|CA|CO|CT|DE|DC|FL|GA|HI|ID|IL|IN|IA|KS|KY|LA|ME|MD|MA|MI|MN|MS|MO|MT|NE|NV|NH|NJ|NM|NY|NC|ND|OH|OK|OR|PA|RI|SC|SD|TN|TX|UT|VT|VA|WA|WV|WI|WY|AS|GU|PR|VI|AA|AE|AP|FM|MP|MH|PW)$";
		/// <summary>
		/// Accepts three shapes only: "12345", "123456789" and "12345-6789". A value like "1234" or
		/// "12345-678" is rejected.
		/// </summary>
		private const string USZipCode = @"^(\d{5})$|^(\d{9})$|^(\d{5})-(\d{4})$";
		/// <summary>
		/// Parentheses, hyphens and spaces are optional between the 3-3-4 digit groups. Both "(555)
		/// 123-4567" and "5551234567" match.
		/// </summary>
		private const string USPhoneNumber = @"^\(?\d{3}\)?-? *\d{3}-? *-?\d{4}$";
		private const string EmailAddress = @"^.+@[a-zA-Z0-9-]+\.[a-zA-Z0-9-.]+$";
		/// <summary>
		/// The whole value must equal exactly one listed two-letter code. A longer or partial value
		/// cannot match.
		/// </summary>
		private const string CountryCode = "^(AF|AX|AL|AG|AQ|AN|AO|AV|AY|AC|AR|AM|AA|AT|AS|AU|AJ|BF|BA|FQ|BG|BB|BO|BE|BH|BN|BD|BT|BL|BK|BC|BV|BR|IO|VI|BX|BU|UV|BM|BY|CB|CM|CA|CV|CJ|CT|CD|CI|CH|KT|IP|CK|CO|CN|CF|CG|CW|CR|CS|IV|HR|CU|UC|CY|EZ|DA|DX|DJ|DO|DR|TT|EC|EG|ES|EK|ER|EN|ET|FK|FO|FM|FJ|FI|FR|FP|FS|GB|GA|GG|GM|GH|GI|GR|GL|GJ|GQ|GT|GK|GV|PU|GY|HA|HM|VT|HO|HK|HQ|HU|IC|IN|ID|IR|IZ|EI|IS|IT|JM|JN|JA|DQ|JE|JQ|JO|KZ|KE|KQ|KR|KN|KS|KV|KU|KG|LA|LG|LE|LT|LI|LY|LS|LH|LU|MC|MK|MA|MI|MY|MV|ML|MT|IM|RM|MR|MP|MF|MX|MQ|MD|MN|MG|MJ|MH|MO|MZ|WA|NR|BQ|NP|NL|NC|NZ|NU|NG|NI|NE|NF|CQ|NO|MU|OC|PK|PS|LQ|PM|PP|PF|PA|PE|RP|PC|PL|PO|RQ|QA|RO|RS|RW|TB|RN|WS|SM|TP|SA|SG|RI|SE|SL|SN|NN|LO|SI|BP|SO|SF|SX|SP|PG|CE|SH|SC|ST|SB|VC|SU|NS|SV|WZ|SW|SZ|SY|TW|TI|TZ|TH|TO|TL|TN|TD|TS|TU|TX|TK|TV|UG|UP|AE|UK|US|UY|UZ|NH|VE|VM|VQ|WQ|WF|WI|YM|ZA|ZI)$";

		/// <summary>
		/// Phone number and email are optional, so they only get format checks. TIN and street
		/// address only get required checks.
		/// </summary>
		private void PayerValidation(IFireFormPayer payer) {
			ValidateTrue(payer.TinNumber.IsEmpty(),
				"This field is required.",
				PayerToField(nameof(payer.TinNumber)));
			//Payer's Name
			ValidateTrue(payer.Name.IsEmpty(),
				"This field is required.",
				PayerToField(nameof(payer.Name)));
			ValidateTrue(!payer.Name.IsEmpty() && !payer.Name.IsMatch(AllNameChars),
				"Payer name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
				PayerToField(nameof(payer.Name)));
			//Payer Address
			ValidateTrue(payer.StreetAddress.IsEmpty(),
				"This field is required.",
				PayerToField(nameof(payer.StreetAddress)));
			ValidateTrue(payer.Country.IsEmpty(),
				"This field is required.",
				PayerToField(nameof(payer.Country)));
			// Payer country must be US. This is why the payer state and ZIP below are always
			// checked against the US patterns.
			ValidateTrue(!payer.Country.IsEmpty() && !payer.Country.IsMatch(USCountryCode),
				"Only US is accepted for Payer country.",
				PayerToField(nameof(payer.Country)));
			ValidateTrue(payer.State.IsEmpty(),
				"This field is required.",
				PayerToField(nameof(payer.State)));
			ValidateTrue(!payer.State.IsEmpty() && !payer.State.IsMatch(USStateTwoLetterCode),
				"Please enter a valid state code.",
				PayerToField(nameof(payer.State)));
			ValidateTrue(payer.City.IsEmpty(),
				"This field is required.",
				PayerToField(nameof(payer.City)));
			ValidateTrue(payer.PostalCode.IsEmpty(),
				"This field is required.",
				PayerToField(nameof(payer.PostalCode)));
			ValidateTrue(!payer.PostalCode.IsEmpty() && !payer.PostalCode.IsMatch(USZipCode),
				"Please enter a valid ZIP code.",
				PayerToField(nameof(payer.PostalCode)));
			//Payer Contact
			ValidateTrue(!payer.PhoneNumber.IsEmpty() && !payer.PhoneNumber.IsMatch(USPhoneNumber),
				"Please enter a valid phone number.",
				PayerToField(nameof(payer.PhoneNumber)));
			ValidateTrue(!payer.Email.IsEmpty() && !payer.Email.IsMatch(EmailAddress),
				"Please enter a valid email.",
				PayerToField(nameof(payer.Email)));
		}

		/// <summary>
		/// A first name is optional, but a last name is required. State and ZIP format rules apply
		/// only when the country is "US".
		/// </summary>
		private void RecipientValidation(IFireFormRecipient recipient) {
			// When this instance also implements I_1095_B, the recipient TIN is not required.
			if (!(this is I_1095_B))
			{
				ValidateTrue(recipient.TinNumber.IsEmpty(),
					"This field is required.",
					RecipientToField(nameof(recipient.TinNumber)));
			}
			ValidateTrue(!recipient.FirstName.IsEmpty() && !recipient.FirstName.IsMatch(AllNameChars),
				"Recipient first name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
				RecipientToField(nameof(recipient.FirstName)));
			ValidateTrue(recipient.LastName.IsEmpty(),
				"This field is required.",
				RecipientToField(nameof(recipient.LastName)));
			ValidateTrue(!recipient.LastName.IsEmpty() && !recipient.LastName.IsMatch(AllNameChars),
				"Recipient last name may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
				RecipientToField(nameof(recipient.LastName)));
			ValidateTrue(!recipient.MiddleName.IsEmpty() && !recipient.MiddleName.IsMatch(AlphaChars),
				"Recipient's Middle Initial may only contain 1 alpha character.",
				RecipientToField(nameof(recipient.MiddleName)));
			ValidateTrue(!recipient.Suffix.IsEmpty() && !recipient.Suffix.IsMatch(AllNameChars),
				"Recipient suffix may only contain A-Z, 0-9, hyphens, apostrophes, period, comma, and ampersand.",
				RecipientToField(nameof(recipient.Suffix)));
			ValidateTrue(recipient.StreetAddress1.IsEmpty(),
				"This field is required.",
				RecipientToField(nameof(recipient.StreetAddress1)));
			ValidateTrue(recipient.Country.IsEmpty(),
				"This field is required.",
				RecipientToField(nameof(recipient.Country)));
			// Uses the full CountryCode list rather than USCountryCode, so recipients may be
			// outside the US.
			ValidateTrue(!recipient.Country.IsEmpty() && !recipient.Country.IsMatch(CountryCode),
				"Please enter a valid country code.",
				RecipientToField(nameof(recipient.Country)));
			ValidateTrue(recipient.State.IsEmpty(),
				"This field is required.",
				RecipientToField(nameof(recipient.State)));
			// A non-US recipient still needs some state value (checked above), but its format is
			// not checked.
			ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US")
				 && !recipient.State.IsEmpty() && !recipient.State.IsMatch(USStateTwoLetterCode),
				"Please enter a valid state code.",
				RecipientToField(nameof(recipient.State)));
			ValidateTrue(recipient.City.IsEmpty(),
				"This field is required.",
				RecipientToField(nameof(recipient.City)));
			ValidateTrue(recipient.PostalCode.IsEmpty(),
				"This field is required.",
				RecipientToField(nameof(recipient.PostalCode)));
			// As with state, a ZIP pattern applied to a foreign postal code would reject valid
			// values. So the pattern is checked only when the country equals "US".
			ValidateTrue(!recipient.Country.IsEmpty() && recipient.Country.IsEqual("US")
				&& !recipient.PostalCode.IsEmpty() && !recipient.PostalCode.IsMatch(USZipCode),
				"Please enter a valid ZIP code.",
				RecipientToField(nameof(recipient.PostalCode)));
			ValidateTrue(!recipient.PhoneNumber.IsEmpty() && !recipient.PhoneNumber.IsMatch(USPhoneNumber),
				"Please enter a valid phone number.",
				RecipientToField(nameof(recipient.PhoneNumber)));
			ValidateTrue(!recipient.Email.IsEmpty() && !recipient.Email.IsMatch(EmailAddress),
				"Please enter a valid email.",
				RecipientToField(nameof(recipient.Email)));
		}

		/// <summary>
		/// Adds one ValidatorResult per field name when the condition is true, all sharing the same
		/// message. With no fields passed, nothing is recorded even if the condition holds.
		/// </summary>
		private void ValidateTrue(bool trueExpression, string message, params string[] fields) {
			if (trueExpression)
				foreach (string field in fields)
					_formErrors.Add(new ValidatorResult(false, message, field));
		}
		/// <summary>
		/// Inverse of ValidateTrue: records errors when the expression is false, with the same
		/// one-result-per-field behaviour.
		/// </summary>
		private void ValidateFalse(bool falseExpression, string message, params string[] fields) {
			if (!falseExpression)
				foreach (string field in fields)
					_formErrors.Add(new ValidatorResult(false, message, field));
		}
		#endregion
	}
}
