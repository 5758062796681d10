/*
 * Declares the fields of one 1099-OID record: payer and recipient contact details, the discount,
 * interest and premium amounts, withholding, two lettered state rows and the FATCA and second-TIN
 * flags.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-OID record as its database operations class reads and writes it.
    /// </summary>
    public interface I_1099_OID
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        /// <summary>
        /// The year is held as text, not a number.
        /// </summary>
        string calendar_year_ { get; set; }
        string PAYERS_phone_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string PAYERS_name1_ { get; set; }
        string PAYERS_city_ { get; set; }
        string PAYERS_state_ { get; set; }
        string PAYERS_country_ { get; set; }
        string PAYERS_postal_code_ { get; set; }
        string PAYERS_telephone_number_ { get; set; }
        string PAYERS_TIN_ { get; set; }
        string RECIPIENTS_TIN_ { get; set; }
        string RECIPIENTS_name1_ { get; set; }
        string RECIPIENTS_name2_ { get; set; }
        string RECIPIENTS_address2_ { get; set; }
        string RECIPIENTS_address1_ { get; set; }
        string RECIPIENTS_city_ { get; set; }
        string RECIPIENTS_state_ { get; set; }
        string RECIPIENTS_country_ { get; set; }
        string RECIPIENTS_ZIP_ { get; set; }
        string Account_number_ { get; set; }
        /// <summary>
        /// Three states: checked, cleared, or null when left untouched.
        /// </summary>
        bool? FATCA_filiing_requirement_ { get; set; }
        bool? _2nd_TIN_not_ { get; set; }
        /// <summary>
        /// The a fields (State_identification_a_, State_tax_withheld_a_, State_a2_) make one state
        /// row and the b fields another; each may be null on its own.
        /// </summary>
        string State_identification_b_ { get; set; }
        string State_identification_a_ { get; set; }
        decimal? State_tax_withheld_a_ { get; set; }
        decimal? State_tax_withheld_b_ { get; set; }
        /// <summary>
        /// Null when blank; IsZero counts null and 0 alike, IsEmpty counts only null, and IsMatch
        /// writes 1234.5 as "1234.5" before testing a pattern.
        /// </summary>
        decimal? Issue_discount_ { get; set; }
        decimal? periodic_interest_ { get; set; }
        decimal? Fed_incometax_withheld_ { get; set; }
        decimal? early_withdrawal_penalty_ { get; set; }
        decimal? Acquisition_premium_ { get; set; }
        decimal? Market_discount_ { get; set; }
        decimal? Discount_USTreasury_obligations_ { get; set; }
        decimal? Investment_expenses_ { get; set; }
        decimal? Bond_premium_ { get; set; }
        decimal? Tax_exempt_OID_ { get; set; }
        string State_a2_ { get; set; }
        string State_b2_ { get; set; }
        string Description_ { get; set; }
        string PAYERS_email_ { get; set; }
        string RECIPIENTS_email_ { get; set; }
        string RECIPIENTS_phone_ { get; set; }
        /// <summary>
        /// Street lines are plain text; IsEmpty counts a value of only spaces as blank.
        /// </summary>
        string PAYERS_street_address1_ { get; set; }
        string PAYERS_street_address2_ { get; set; }
    }
}
