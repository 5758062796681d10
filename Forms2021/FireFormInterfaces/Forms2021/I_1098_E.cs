/*
 * Declares the fields of one 1098-E student loan interest record: recipient and borrower contact
 * details, the interest amount, and the void, corrected and fees flags.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1098-E record as its database operations class reads and writes it.
    /// </summary>
    public interface I_1098_E
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string RECIPIENTS_state_ { get; set; }
        string RECIPIENTS_Name1_ { get; set; }
        string RECIPIENTS_Name2_ { get; set; }
        string RECIPIENTS_address_1_ { get; set; }
        string RECIPIENTS_address_2_ { get; set; }
        string RECIPIENTS_city_ { get; set; }
        string RECIPIENTS_country_code_ { get; set; }
        string RECIPIENTS_ZIP_code_ { get; set; }
        string RECIPIENTS_telephone_number_ { get; set; }
        /// <summary>
        /// Held as text, so leading zeros stay as entered.
        /// </summary>
        string RECIPIENTS_TIN_ { get; set; }
        string BORROWERS_TIN_ { get; set; }
        /// <summary>
        /// Null when the interest box is blank; IsZero treats null and 0 alike, while IsEmpty is
        /// true only for null.
        /// </summary>
        decimal? Student_loan_interest_ { get; set; }
        string BORROWERS_Name1_ { get; set; }
        string BORROWERS_Name2_ { get; set; }
        string BORROWERS_address_1_ { get; set; }
        string BORROWERS_address_2_ { get; set; }
        string BORROWERS_city_ { get; set; }
        string BORROWERS_state_ { get; set; }
        string BORROWERS_country_ { get; set; }
        string BORROWERS_ZIP_ { get; set; }
        /// <summary>
        /// A three-state box: checked, cleared, or null when left untouched.
        /// </summary>
        bool? loan_origination_fees_ { get; set; }
        string Account_number_ { get; set; }
        string RECIPIENTS_email_ { get; set; }
        string BORROWERS_email_ { get; set; }
        string BORROWERS_phone_ { get; set; }
    }
}
