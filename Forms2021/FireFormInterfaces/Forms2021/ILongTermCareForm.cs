/*
 * Declares the fields of one long-term care record, so code that reads or writes such records can
 * work through any class that carries them. Nullable amounts, flags and dates let a box be blank
 * as well as zero, unchecked or set, and the IsEmpty checks in FireFormValidations tell these
 * apart.
 */
using System;

namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-LTC record as its database operations class reads and writes it.
    /// </summary>
    public interface ILongTermCareForm
    {
        long Id { get; set; }
        string Account_number_ { get; set; }
        /// <summary>
        /// Three states: true, false, or null for a box that was neither checked nor cleared;
        /// IsEmpty(bool?) is true only for null.
        /// </summary>
        bool? Qualified_contract_ { get; set; }
        /// <summary>
        /// Null means no amount was entered, while 0 is an entered amount; the sum-based
        /// comparisons in ValidationExtensions count a null here as 0 when it is one of the others.
        /// </summary>
        decimal? Longterm_care_benefits_ { get; set; }
        bool? Chronically_ill_ { get; set; }
        bool? Terminally_ill_ { get; set; }
        /// <summary>
        /// TINs are held as text, so leading zeros or dashes stay as entered.
        /// </summary>
        string INSUREDS_TIN_ { get; set; }
        DateTime? Date_certified_ { get; set; }
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string PAYERS_address2_ { get; set; }
        string PAYERS_city_ { get; set; }
        string PAYERS_state_ { get; set; }
        string PAYERS_country_code_ { get; set; }
        string PAYERS_postal_code_ { get; set; }
        string PAYERS_telephone_no_ { get; set; }
        string PAYERS_TIN_ { get; set; }
        string PAYERS_Name1_ { get; set; }
        string PAYERS_Name2_ { get; set; }
        string PAYERS_address1_ { get; set; }
        decimal? Accelerated_death_benefits_ { get; set; }
        e_1099_LTCType_Payments_ Type_Payments_ { get; set; }
        string INSUREDS_Street_address_ { get; set; }
        string INSUREDS_name_ { get; set; }
        string INSUREDS_state_ { get; set; }
        string INSUREDS_country_ { get; set; }
        string INSUREDS_postal_code_ { get; set; }
        string INSUREDS_city_ { get; set; }
        string PAYERS_email_ { get; set; }
        string POLICYHOLDERS_name1_ { get; set; }
        string POLICYHOLDERS_TIN_ { get; set; }
        string POLICYHOLDERS_name2_ { get; set; }
        string POLICYHOLDERS_address1_ { get; set; }
        string POLICYHOLDERS_address2_ { get; set; }
        string POLICYHOLDERS_city_ { get; set; }
        string POLICYHOLDERS_state_ { get; set; }
        string POLICYHOLDERS_country_ { get; set; }
        string POLICYHOLDERS_postal_code_ { get; set; }
        string POLICYHOLDERS_email_ { get; set; }
        string POLICYHOLDERS_phone_ { get; set; }
        string calendar_year_ { get; set; }
    }
}
