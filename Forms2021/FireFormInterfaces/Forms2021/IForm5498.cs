/*
 * Declares the members that one Form 5498 record exposes to its database operations class: the
 * trustee and participant blocks, the account-type choice, contribution and value amounts, the RMD
 * date, and the late-contribution and repayment codes. Nullable types let any box stay empty. The
 * account type is the exception: its empty state is the enum member NoSelection.
 */
using System;

namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 5498 record as its database operations class reads and writes it.
    /// </summary>
    public interface IForm5498
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        /// <summary>
        /// This member is not nullable. NoSelection (0) is the blank box, and it is also the enum's
        /// default value.
        /// </summary>
        e_5498Type_of_account_ Type_of_account_ { get; set; }
        bool? RMD_for_2019_ { get; set; }
        decimal? IRA_contributions_ { get; set; }
        decimal? Rollover_contributions_ { get; set; }
        decimal? FMV_of_account_ { get; set; }
        decimal? Life_insurance_cost_ { get; set; }
        decimal? Roth_IRA_conversion_amt_ { get; set; }
        decimal? Recharacterized_contrib_ { get; set; }
        decimal? SEP_contributions_ { get; set; }
        decimal? SIMPLE_contributions_ { get; set; }
        decimal? RMD_amount_ { get; set; }
        decimal? Roth_IRA_contributions_ { get; set; }
        DateTime? RMD_date_ { get; set; }
        decimal? Late_contrib_ { get; set; }
        decimal? Repayments_ { get; set; }
        decimal? FMV_specified_assets_ { get; set; }
        /// <summary>
        /// Unlike the decimal amounts, this is an int?. Generate.Format's default case writes it
        /// with the invariant culture, with no separators or decimal places.
        /// </summary>
        int? Late_Contrib_Year_ { get; set; }
        /// <summary>
        /// Codes are free text. Generate.Format returns a string unchanged, so any length or casing
        /// reaches the form as entered.
        /// </summary>
        string Late_Contrib_Code_ { get; set; }
        string Repayment_Code_ { get; set; }
        string specified_asset_codes_ { get; set; }
        string TRUSTEES_name1_ { get; set; }
        string TRUSTEES_city_ { get; set; }
        string TRUSTEES_state_ { get; set; }
        string TRUSTEES_country_ { get; set; }
        /// <summary>
        /// City, state, postal code and country can be joined by CityStateZipCountryFormatter into
        /// one line such as "City, ST 12345". That formatter leaves out a country of "US" and skips
        /// any blank part.
        /// </summary>
        string TRUSTEES_postal_code_ { get; set; }
        string TRUSTEES_telephone_number_ { get; set; }
        string TRUSTEES_TIN_ { get; set; }
        string PARTICIPANTS_TIN_ { get; set; }
        string PARTICIPANTS_name1_ { get; set; }
        string PARTICIPANTS_name2_ { get; set; }
        string PARTICIPANTS_address1_ { get; set; }
        string PARTICIPANTS_address2_ { get; set; }
        string PARTICIPANTS_city_ { get; set; }
        string PARTICIPANTS_state_ { get; set; }
        string PARTICIPANTS_country_ { get; set; }
        string PARTICIPANTS_ZIP_ { get; set; }
        string Account_number_ { get; set; }
        string TRUSTEES_email_ { get; set; }
        string PARTICIPANTS_email_ { get; set; }
        string PARTICIPANTS_phone_ { get; set; }
        string TRUSTEES_street_address2_ { get; set; }
        string TRUSTEES_street_address1_ { get; set; }
    }
}
