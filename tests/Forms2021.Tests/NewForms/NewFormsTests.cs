/*
 * Puts ten form types through their print classes and templates, plus the W-3C validation rules.
 * The 1099-A test reads the template embedded beside its print class and, through
 * PrintTests.PageFields, checks that its one page has exactly one field for each ToFieldData name
 * in each slot. The theory prints one record per print class and reads back slot 1's name and
 * amount fields from the page.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LanviLor;
using LanviLor.Forms2021;
using Forms2021.Tests.Printing;
using RalriTo.Forms2021;
using Xunit;

namespace Forms2021.Tests.NewForms
{
    /// <summary>
    /// The ten data classes written for the forms library, through their templates and print classes.
    /// </summary>
    public class NewFormsTests
    {
        [Fact]
        public void The_1099A_template_holds_a_field_for_every_name_of_ToFieldData_in_each_slot()
        {
            // The template comes from the manifest resource of the print class's assembly, named
            // by RESOURCE_NAME.
            var template = typeof(Print_5146_LAA_1099A_2021_OUTPUT).Assembly.GetManifestResourceStream(Print_5146_LAA_1099A_2021_OUTPUT.RESOURCE_NAME);

            // Single also asserts that the template has exactly one page.
            var fields = PrintTests.PageFields(template).Single().Keys;

            // Field names are the ToFieldData name plus the slot number, for example
            // "BORROWERS_name1_#" in slot 1 becomes "BORROWERS_name1_#1".
            var expected = Enumerable.Range(1, Print_5146_LAA_1099A_2021_OUTPUT.FORMS_PER_PAGE)
                .SelectMany(slot => new _1099_A().ToFieldData().Select(f => f.Name + slot));
            // Both lists are sorted before comparing, so order does not matter, but a missing,
            // extra or doubled field fails.
            Assert.Equal(expected.OrderBy(n => n), fields.OrderBy(n => n));
        }

        /// <summary>One print class a form: a record, the field of its name and of an amount.</summary>
        public static IEnumerable<object[]> Forms => new[]
        {
            new object[] { new Print_5156_LGA_1099G_2021_OUTPUT(), new _1099_G { RECIPIENTS_name_1_ = "Ann Lee", Unemployment_compensation_ = 1200.5m }, "RECIPIENTS_name_1_", "Unemployment_compensation_" },
            new object[] { new Print_5170_L58A_5498_2021_OUTPUT(), new Form5498Data { PARTICIPANTS_name1_ = "Ann Lee", IRA_contributions_ = 1200.5m }, "PARTICIPANTS_name1_", "IRA_contributions_" },
            new object[] { new Print_5230_LW2GA_W2G_2021_OUTPUT(), new W_2G { WINNERS_name1_ = "Ann Lee", Reportable_winnings_ = 1200.5m }, "WINNERS_name1_", "Reportable_winnings_" },
            new object[] { new Print_5185_L18EA_1098E_2021_OUTPUT(), new _1098_E { BORROWERS_Name1_ = "Ann Lee", Student_loan_interest_ = 1200.5m }, "BORROWERS_Name1_", "Student_loan_interest_" },
            new object[] { new Print_5194_LQA_1099Q_2021_OUTPUT(), new _1099_Q { RECIPIENTS_Name1_ = "Ann Lee", Gross_distribution_ = 1200.5m }, "RECIPIENTS_Name1_", "Gross_distribution_" },
            new object[] { new Print_3922A_2021_CopyA_OUTPUT(), new Form3922 { EMPLOYEES_Name1_ = "Ann Lee", Exercise_price_paid_ = 1200.5m }, "EMPLOYEES_Name1_", "Exercise_price_paid_" },
            new object[] { new Print_5123_LSAA_1099SA_2021_OUTPUT(), new _1099_SA { RECIPIENTS_Name1_ = "Ann Lee", Gross_distribution_ = 1200.5m }, "RECIPIENTS_Name1_", "Gross_distribution_" },
            new object[] { new Print_5167_LPB_1099PATR_2021_OUTPUT(), new _1099_PATR { RECIPIENTS_name1_ = "Ann Lee", Patronage_dividends_ = 1200.5m }, "RECIPIENTS_name1_", "Patronage_dividends_" },
            new object[] { new Print_5309_LW3C_W3C_2021_OUTPUT(), new W_3C { Employers_name_ = "Ann Lee", Wages_tips_corr_ = 1200.5m }, "Employers_name_", "Wages_tips_corr_" },
            new object[] { new Print_5146_LAA_1099A_2021_OUTPUT(), new _1099_A { BORROWERS_name1_ = "Ann Lee", Balance_principal_outstanding_ = 1200.5m }, "BORROWERS_name1_", "Balance_principal_outstanding_" },
        };

        [Theory, MemberData(nameof(Forms))]
        public void A_print_class_of_each_new_form_fills_its_template_with_the_record(IPrint print, object record, string nameField, string amountField)
        {
            // One record with default PrintParameters fills slot 1 only.
            var page = PrintTests.PageFields(print.PrintToPDF(new List<object> { record }, new PrintParameters())).Single();

            // Values come back in parentheses, the PDF string form the page reader returns. The
            // amount 1200.5 prints with two decimals as 1200.50.
            Assert.Equal("(Ann Lee)", page[nameField + "#1"]);
            Assert.Equal("(1200.50)", page[amountField + "#1"]);
        }

        [Fact]
        public void W3C_requires_one_valid_kind_of_payer_and_of_employer()
        {
            var form = new W_3C { Kind_of_Payer_ = "Z" };

            // invalid keeps the result of this call; the later property changes do not affect it.
            var invalid = form.Validate();
            form.Kind_of_Payer_ = "r";
            form.Kind_of_Employer_ = "N";
            var valid = form.Validate();

            Assert.False(invalid.IsValid);
            Assert.Contains("\"Kind_of_Payer_\":\"Please enter a valid Kind of Payer.", invalid.Errors);
            // A code that was never set is reported as required, not as an invalid kind.
            Assert.Contains("\"Kind_of_Employer_\":\"This field is required.\"", invalid.Errors);
            // Lower-case "r" passes, so the payer kind check ignores case here.
            Assert.True(valid.IsValid, valid.Errors);
            Assert.Equal("{  }", valid.Errors);
        }
    }
}
