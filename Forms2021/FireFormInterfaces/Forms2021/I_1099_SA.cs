/*
 * Declares the fields of one 1099-SA record: trustee and recipient contact details, the gross
 * distribution, earnings on excess contributions, the value at date of death, the account type and
 * the distribution code.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-SA record as its database operations class reads and writes it.
    /// </summary>
    public interface I_1099_SA
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        /// <summary>
        /// Kept as text; IsEqual compares it case-sensitively, so "a" and "A" differ.
        /// </summary>
        string Distribution_code_ { get; set; }
        decimal? Earnings_on_excess_cont_ { get; set; }
        decimal? FMV_date_of_death_ { get; set; }
        e_1099_SAType_of_account_ Type_of_account_ { get; set; }
        string TRUSTEES_Name1_ { get; set; }
        string TRUSTEES_Name2_ { get; set; }
        string TRUSTEES_address_1_ { get; set; }
        string TRUSTEES_address_2_ { get; set; }
        string TRUSTEES_city_ { get; set; }
        string TRUSTEES_state_ { get; set; }
        string TRUSTEES_country_code_ { get; set; }
        string TRUSTEES_ZIP_code_ { get; set; }
        string RECIPIENTS_TIN_ { get; set; }
        string RECIPIENTS_Name1_ { get; set; }
        string RECIPIENTS_city_ { get; set; }
        string RECIPIENTS_state_ { get; set; }
        string RECIPIENTS_country_ { get; set; }
        string RECIPIENTS_ZIP_ { get; set; }
        string TRUSTEES_telephone_number_ { get; set; }
        /// <summary>
        /// Null when blank, which is distinct from an entered 0.
        /// </summary>
        decimal? Gross_distribution_ { get; set; }
        string RECIPIENTS_Name2_ { get; set; }
        string RECIPIENTS_address_ { get; set; }
        string Account_number_ { get; set; }
        string TRUSTEES_email_ { get; set; }
        string RECIPIENTS_email_ { get; set; }
        string RECIPIENTS_phone_ { get; set; }
        /// <summary>
        /// Held as text, keeping any leading zeros.
        /// </summary>
        string TRUSTEES_TIN_ { get; set; }
        /// <summary>
        /// The year is held as text.
        /// </summary>
        string calendar_year_ { get; set; }
    }
}
