/*
 * Declares the fields of one 1099-Q record: payer and recipient contact details, the gross
 * distribution split into earnings and basis, the fair market value, the trustee and beneficiary
 * flags, and the distribution source and code.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-Q record as its database operations class reads and writes it.
    /// </summary>
    public interface I_1099_Q
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        /// <summary>
        /// The year is held as text.
        /// </summary>
        string calendar_year_ { get; set; }
        string PAYERS_phone_ { get; set; }
        string Account_number_ { get; set; }
        string PAYERS_Name1_ { get; set; }
        string PAYERS_TRUSTEES_TIN_ { get; set; }
        string RECIPIENTS_TIN_ { get; set; }
        string RECIPIENTS_Name1_ { get; set; }
        string RECIPIENTS_Name2_ { get; set; }
        string RECIPIENTS_city_ { get; set; }
        string RECIPIENTS_state_ { get; set; }
        string RECIPIENTS_country_ { get; set; }
        string RECIPIENTS_ZIP_ { get; set; }
        /// <summary>
        /// Null when blank; IsGreaterThan(Earnings_, Basis_) on a gross of 100 with earnings of 30
        /// and a null basis compares 100 with 30.
        /// </summary>
        decimal? Gross_distribution_ { get; set; }
        decimal? Earnings_ { get; set; }
        decimal? Basis_ { get; set; }
        bool? CORRECTED_ { get; set; }
        /// <summary>
        /// Three states: checked, cleared, or null when untouched.
        /// </summary>
        bool? Trustee_trustee_ { get; set; }
        bool? Designated_beneficiary_ { get; set; }
        e_1099_QDistribution_from_ Distribution_from_ { get; set; }
        string PAYERS_state_ { get; set; }
        string PAYERS_country_code_ { get; set; }
        string PAYERS_ZIP_code_ { get; set; }
        string PAYERS_telephone_number_ { get; set; }
        string PAYERS_Name2_ { get; set; }
        string PAYERS_city_ { get; set; }
        string PAYERS_address1_ { get; set; }
        string PAYERS_address2_ { get; set; }
        string RECIPIENTS_address1_ { get; set; }
        string RECIPIENTS_address2_ { get; set; }
        decimal? Fair_market_value_ { get; set; }
        /// <summary>
        /// Kept as text; IsEqual compares codes case-sensitively.
        /// </summary>
        string Distribution_code_ { get; set; }
        string PAYERS_email_ { get; set; }
        string RECIPIENTS_email_ { get; set; }
        string RECIPIENTS_phone_ { get; set; }
    }
}
