/*
 * Declares the fields of one 1099-PATR record: payer and recipient contact details, the dividend
 * and distribution amounts, withholding, the section 199A amounts, the credits and the specified
 * cooperative flag.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-PATR record (taxable distributions received from cooperatives, 2021): the boxes of the form.
    /// </summary>
    public interface I_1099_PATR
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string PAYERS_name1_ { get; set; }
        string PAYERS_name2_ { get; set; }
        string PAYERS_street_address1_ { get; set; }
        string PAYERS_street_address2_ { get; set; }
        string PAYERS_city_ { get; set; }
        string PAYERS_state_ { get; set; }
        string PAYERS_country_ { get; set; }
        string PAYERS_postal_code_ { get; set; }
        string PAYERS_telephone_number_ { get; set; }
        string PAYERS_email_ { get; set; }
        /// <summary>
        /// Held as text, keeping any leading zeros.
        /// </summary>
        string PAYERS_TIN_ { get; set; }
        string RECIPIENTS_TIN_ { get; set; }
        string RECIPIENTS_name1_ { get; set; }
        string RECIPIENTS_name2_ { get; set; }
        string RECIPIENTS_address1_ { get; set; }
        string RECIPIENTS_address2_ { get; set; }
        string RECIPIENTS_city_ { get; set; }
        string RECIPIENTS_state_ { get; set; }
        string RECIPIENTS_country_ { get; set; }
        string RECIPIENTS_ZIP_ { get; set; }
        string RECIPIENTS_email_ { get; set; }
        string RECIPIENTS_phone_ { get; set; }
        string Account_number_ { get; set; }
        /// <summary>
        /// Null means the box was neither checked nor cleared.
        /// </summary>
        bool? _2nd_TIN_not_ { get; set; }
        /// <summary>
        /// Each amount is null when blank; when several are summed as the others in a comparison,
        /// the nulls add 0, so 50 against (null, 20, 10) compares 50 with 30.
        /// </summary>
        decimal? Patronage_dividends_ { get; set; }
        decimal? Nonpatronage_distributions_ { get; set; }
        decimal? Perunit_retain_allocations_ { get; set; }
        /// <summary>
        /// A null withholding answers false to IsGreaterThan, IsLessThan and
        /// IsGreaterThanOrEqualTo.
        /// </summary>
        decimal? Federal_income_tax_withheld_ { get; set; }
        decimal? Redemption_nonqualified_notices_ { get; set; }
        decimal? Section_199Ag_deduction_ { get; set; }
        decimal? Qualified_payments_ { get; set; }
        decimal? Section_199Aa_qual_items_ { get; set; }
        decimal? Section_199Aa_SSTB_items_ { get; set; }
        decimal? Investment_credit_ { get; set; }
        decimal? Work_opportunity_credit_ { get; set; }
        decimal? Other_credits_deductions_ { get; set; }
        /// <summary>
        /// Three states: checked, cleared, or null when untouched.
        /// </summary>
        bool? Specified_Coop_ { get; set; }
    }
}
