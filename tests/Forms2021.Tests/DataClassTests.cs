/*
 * Checks the W-2C and 5498-SA data classes and the validation helpers under them. Validate runs on
 * a full W-2C from ValidW2C, on a blank one, and on copies with one field changed, and the tests
 * assert the Id and substrings of the JSON-like Errors text. ToFieldData is checked for its field
 * names, which end in "_#", and for typed values, joined address lines and enum text. The last two
 * tests call the decimal?, string and bool? extension checks and Validators.IsRequired directly.
 */
using System.Linq;
using FireFormCode;
using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using FireFormValidations;
using LanviLor;
using RalriTo.Forms2021;
using Xunit;

namespace Forms2021.Tests
{
    /// <summary>
    /// The form data classes (validation and ToFieldData) and the framework rules they rest on.
    /// </summary>
    public class DataClassTests
    {
        /// <summary>A W-2C that passes every check: full payer and employee, one corrected box.</summary>
        private static W_2C ValidW2C()
        {
            // Each call builds a new object, so a test can change its copy freely.
            // Employers_state_ is lower case "il", yet the record validates and ToFieldData gives
            // "IL". The Kind codes "R" and "N" are in the supported lists tested at the end, and
            // the one previous/corrected wages pair (5000 to 5200) meets the "at least one
            // Previously Reported amount" rule.
            return new W_2C
            {
                Id = 42,
                Employers_FED_EIN_ = "12-3456789",
                Employers_name_ = "Acme Corp",
                Employers_address1_ = "1 Main St",
                Employers_city_ = "Springfield",
                Employers_state_ = "il",
                Employers_code_ = "62701",
                Employers_country_ = "US",
                Employees_SSN_ = "123-45-6789",
                Employees_first_ = "Jane",
                Employees_last_ = "Doe",
                Employees_address1_ = "2 Oak Ave",
                Employees_city_ = "Springfield",
                Employees_state_ = "IL",
                Employees_code_ = "62702",
                Employees_country_ = "US",
                Kind_of_Payer_Previous_ = "R",
                Kind_of_Payer_Corrected_ = "R",
                Kind_of_Employer_Previous_ = "N",
                Kind_of_Employer_Corrected_ = "N",
                Wages_tips_prev_ = 5000m,
                Wages_tips_corr_ = 5200m,
            };
        }

        [Fact]
        public void W2C_Validate_ValidRecord()
        {
            ValidationResult result = ValidW2C().Validate();

            // Errors is passed as the message so a failure shows what was reported.
            Assert.True(result.IsValid, result.Errors);
            Assert.Equal(42, result.Id);
            // With no errors the text is exactly "{  }", braces around two spaces, so any entry or
            // change in spacing fails here.
            Assert.Equal("{  }", result.Errors);
        }

        [Fact]
        public void W2C_Validate_BlankRecord_ReportsRequiredFieldsByPart()
        {
            ValidationResult result = new W_2C { Id = 7 }.Validate();

            Assert.False(result.IsValid);
            Assert.Equal(7, result.Id);
            // IsRequired's message first, then the recipient check's, under the form's field name.
            Assert.Contains("\"Employees_SSN_\":\"Required|This field is required.\"", result.Errors);
            // The employer name gets only the plain message with no "Required|" entry, unlike the
            // employee SSN.
            Assert.Contains("\"Employers_name_\":\"This field is required.\"", result.Errors);
            // Each part also reports its own flag as a string entry.
            Assert.Contains("\"isPayerValid\":\"false\"", result.Errors);
            Assert.Contains("\"isRecipientValid\":\"false\"", result.Errors);
            // The blank record has no amounts at all, which gives this form-level message.
            Assert.Contains("You are required to fill out at least one Previously Reported amount", result.Errors);
        }

        [Fact]
        public void W2C_Validate_SocialSecurityCapAppliesToBox3PlusBox7()
        {
            // Worked numbers: corrected box 3 plus box 7 is 130000 + 8000 = 138000, over the
            // 137700 cap, so the error sits on Social_security_tips_corr_. Medicare wages (101000
            // and 140000) are at least box 3 plus box 7 on each side, and the at-cap record passes
            // every other check.
            W_2C form = ValidW2C();
            form.Social_security_wages_prev_ = 100000m;
            form.Social_security_wages_corr_ = 130000m;
            form.Social_security_tips_prev_ = 1000m;
            form.Social_security_tips_corr_ = 8000m;
            form.Medicare_wages_prev_ = 101000m;
            form.Medicare_wages_corr_ = 140000m;

            ValidationResult over = form.Validate();
            Assert.False(over.IsValid);
            Assert.Contains("\"Social_security_tips_corr_\":\"The sum of Correct Information Box 3 and Correct Information Box 7 must not be greater than $137,700.\"", over.Errors);

            // Exactly the cap passes.
            form.Social_security_tips_corr_ = 7700m;
            // With 7700 the sum is 130000 + 7700 = 137700, equal to the cap; it passes, so the
            // check is strictly greater than.
            ValidationResult atCap = form.Validate();
            Assert.True(atCap.IsValid, atCap.Errors);
        }

        [Fact]
        public void W2C_Validate_UnknownKindOfPayer()
        {
            W_2C form = ValidW2C();
            form.Kind_of_Payer_Corrected_ = "Z";

            ValidationResult result = form.Validate();

            Assert.False(result.IsValid);
            Assert.Contains("\"Kind_of_Payer_Corrected_\":\"Please enter a valid Kind of Payer.", result.Errors);
            // Only the bad field is reported: the previous-side code and the isPayerValid flag
            // stay out of the errors.
            Assert.DoesNotContain("Kind_of_Payer_Previous_", result.Errors);
            Assert.DoesNotContain("isPayerValid", result.Errors);
        }

        [Fact]
        public void W2C_ToFieldData_NamesAndValues()
        {
            var fields = ValidW2C().ToFieldData();

            // The count pins the whole field list, so adding or dropping a field in ToFieldData
            // changes it.
            Assert.Equal(118, fields.Count);
            Assert.All(fields, f => Assert.EndsWith("_#", f.Name));
            Assert.Equal("12-3456789", Assert.IsType<FieldDataString>(fields.Single(f => f.Name == "Employers_FED_EIN_#")).Value);
            Assert.Equal("IL", Assert.IsType<FieldDataString>(fields.Single(f => f.Name == "Employers_state_#")).Value);
            // Amounts stay decimals, and an unset bool stays null instead of turning into false.
            Assert.Equal(5200m, Assert.IsType<FieldDataDecimal>(fields.Single(f => f.Name == "Wages_tips_corr_#")).Value);
            Assert.Null(Assert.IsType<FieldDataBool>(fields.Single(f => f.Name == "Statutory_employee_corr_#")).Value);
            // The joined line is city, comma, space, upper-case state, space, zip.
            Assert.Equal("Springfield, IL 62701", ((FieldDataString)fields.Single(f => f.Name == "Employers_City_State_Zip_#")).Value);
            Assert.Equal("2021", ((FieldDataString)fields.Single(f => f.Name == "Tax_year_#")).Value);
        }

        [Fact]
        public void _5498SA_ToFieldData_NamesAndValues()
        {
            var form = new _5498_SA
            {
                TRUSTEES_Name1_ = "First Trust",
                TRUSTEES_city_ = "Toronto",
                TRUSTEES_state_ = "ON",
                TRUSTEES_ZIP_code_ = "M5V 1A1",
                TRUSTEES_country_code_ = "CA",
                FMV_ = 1234.56m,
                Type_of_account_ = e_5498_SAType_of_account_.HSA,
            };

            var fields = form.ToFieldData();

            Assert.Equal("First Trust", ((FieldDataString)fields.Single(f => f.Name == "TRUSTEES_Name1_#")).Value);
            Assert.Equal(1234.56m, ((FieldDataDecimal)fields.Single(f => f.Name == "FMV_#")).Value);
            Assert.Equal("HSA", ((FieldDataString)fields.Single(f => f.Name == "Type_of_account_#")).Value);
            // Country comes last, after the zip, even though the field name lists it before zip;
            // the enum is written by its name.
            Assert.Equal("Toronto, ON M5V 1A1 CA", ((FieldDataString)fields.Single(f => f.Name == "TRUSTEES_city_state_country_zip_#")).Value);

            // NoSelection leaves the box blank.
            form.Type_of_account_ = e_5498_SAType_of_account_.NoSelection;
            // Assumes ToFieldData reads the current property value on each call.
            Assert.Equal("", ((FieldDataString)form.ToFieldData().Single(f => f.Name == "Type_of_account_#")).Value);
        }

        [Fact]
        public void Validations_AmountsCompareWithTheSumOfTheOthers_BlankAsZero()
        {
            decimal? blank = null;

            // A blank argument counts as zero in the sum: 900 > 500 + 0 + 300 = 800 is true, 800 >
            // 800 is false, 800 >= 800 is true.
            Assert.True(((decimal?)900m).IsGreaterThan(500m, blank, 300m));
            Assert.False(((decimal?)800m).IsGreaterThan(500m, 300m));
            Assert.True(((decimal?)800m).IsGreaterThanOrEqualTo(500m, 300m));
            // A blank value on the left fails every comparison, even >= 0, although IsZero treats
            // it as zero.
            Assert.False(blank.IsLessThan(1m));
            Assert.False(blank.IsGreaterThanOrEqualTo(0m));
            Assert.True(blank.IsZero());
            Assert.False(((decimal?)0.01m).IsZero());
            Assert.True(blank.IsEmpty());
            // IsEmpty separates null from an entered zero.
            Assert.False(((decimal?)0m).IsEmpty());
        }

        [Fact]
        public void Validations_TextChecksAndKindCodes()
        {
            // Whitespace-only text counts as empty.
            Assert.True("  ".IsEmpty());
            Assert.True(((string)null).IsEmpty());
            Assert.True(((bool?)null).IsEmpty());
            // IsMatch tests the decimal's text: 1234.5 matches, while -5 fails on its minus sign.
            Assert.True(((decimal?)1234.5m).IsMatch("^\\d+(\\.?\\d{1,2})?$"));
            Assert.False(((decimal?)-5m).IsMatch("^\\d+(\\.?\\d{1,2})?$"));
            // IsEqual is case-sensitive.
            Assert.False("us".IsEqual("US"));

            // The payer and employer code lists differ: "R" is a payer kind only, and "S" is an
            // employer kind only.
            Assert.All(new[] { "A", "H", "M", "Q", "X", "F", "R" }, k => Assert.True(k.IsSupportedPayerKind()));
            Assert.False("S".IsSupportedPayerKind());
            Assert.All(new[] { "F", "S", "T", "Y", "N" }, k => Assert.True(k.IsSupportedEmployerKind()));
            Assert.False("R".IsSupportedEmployerKind());

            // A whitespace-only value counts as missing, and the result names the field it was
            // given.
            ValidatorResult missing = Validators.IsRequired(" ", "Employees_city_");
            Assert.False(missing.IsValid);
            Assert.Equal("Employees_city_", missing.Field);
            Assert.True(Validators.IsRequired("Springfield", "Employees_city_").IsValid);
        }
    }
}
