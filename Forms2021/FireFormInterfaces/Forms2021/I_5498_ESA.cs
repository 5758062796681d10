/*
 * Declares the fields of one 5498-ESA record: trustee and beneficiary contact details, the
 * contribution and rollover amounts, and the void and corrected flags.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 5498-ESA record as its database operations class reads and writes it.
    /// </summary>
    public interface I_5498_ESA
    {
        /// <summary>
        /// Three states: checked, cleared, or null when untouched.
        /// </summary>
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string Account_number_ { get; set; }
        /// <summary>
        /// Null when blank; IsZero counts null and 0 alike, while IsEmpty counts only null.
        /// </summary>
        decimal? Coverdell_ESA_contributions_ { get; set; }
        decimal? Rollover_contributions_ { get; set; }
        string TRUSTEES_TIN_ { get; set; }
        /// <summary>
        /// Held as text, keeping any leading zeros.
        /// </summary>
        string BENEFICIARYS_TIN_ { get; set; }
        string BENEFICIARYS_Name1_ { get; set; }
        string BENEFICIARYS_Name2_ { get; set; }
        /// <summary>
        /// A single street line; IsEmpty counts null, empty and all-space text as blank.
        /// </summary>
        string BENEFICIARYS_address_ { get; set; }
        string BENEFICIARYS_city_ { get; set; }
        string BENEFICIARYS_state_ { get; set; }
        string BENEFICIARYS_country_ { get; set; }
        string BENEFICIARYS_ZIP_ { get; set; }
        string TRUSTEES_name1_ { get; set; }
        string TRUSTEES_name2_ { get; set; }
        string TRUSTEES_address1_ { get; set; }
        string TRUSTEES_address2_ { get; set; }
        string TRUSTEES_city_ { get; set; }
        string TRUSTEES_state_ { get; set; }
        string TRUSTEES_country_code_ { get; set; }
        string TRUSTEES_ZIP_code_ { get; set; }
        string TRUSTEES_telephone_number_ { get; set; }
        string TRUSTEES_email_ { get; set; }
        string BENEFICIARYS_email_ { get; set; }
        string BENEFICIARYS_phone_ { get; set; }
    }
}
