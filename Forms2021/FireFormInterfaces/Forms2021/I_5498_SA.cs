/*
 * Declares the fields of one 5498-SA record: trustee and participant contact details, the
 * contribution, rollover and fair market value amounts, and the account type.
 */
namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 5498-SA record as its database operations class reads and writes it.
    /// </summary>
    public interface I_5498_SA
    {
        long Id { get; set; }
        /// <summary>
        /// Three states: checked, cleared, or null when untouched.
        /// </summary>
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string TRUSTEES_Name1_ { get; set; }
        string TRUSTEES_Name2_ { get; set; }
        string TRUSTEES_address_1_ { get; set; }
        string TRUSTEES_address_2_ { get; set; }
        string TRUSTEES_city_ { get; set; }
        string TRUSTEES_state_ { get; set; }
        string TRUSTEES_country_code_ { get; set; }
        string TRUSTEES_ZIP_code_ { get; set; }
        string TRUSTEES_telephone_number_ { get; set; }
        string TRUSTEES_TIN_ { get; set; }
        string PARTICIPANTS_TIN_ { get; set; }
        string PARTICIPANTS_Name1_ { get; set; }
        string PARTICIPANTS_Name2_ { get; set; }
        string PARTICIPANTS_address_1_ { get; set; }
        string PARTICIPANTS_city_ { get; set; }
        string PARTICIPANTS_state_ { get; set; }
        string PARTICIPANTS_country_ { get; set; }
        string PARTICIPANTS_ZIP_ { get; set; }
        string Account_number_ { get; set; }
        /// <summary>
        /// The year-named contribution boxes are nullable amounts like the rest; a null one counts
        /// as 0 when listed among the others of a comparison, but answers false when it is the
        /// value being compared.
        /// </summary>
        decimal? Total_contributions_made_2018_ { get; set; }
        decimal? Archer_MSA_made_2018_ { get; set; }
        /// <summary>
        /// Null when no value was entered; 0 is an entered value.
        /// </summary>
        decimal? FMV_ { get; set; }
        e_5498_SAType_of_account_ Type_of_account_ { get; set; }
        decimal? Rollover_contributions_ { get; set; }
        decimal? Total_contrib_2019_ { get; set; }
        string TRUSTEES_email_ { get; set; }
        string PARTICIPANTS_email_ { get; set; }
        string PARTICIPANTS_phone_ { get; set; }
        string TRUSTEES_phone_ { get; set; }
    }
}
