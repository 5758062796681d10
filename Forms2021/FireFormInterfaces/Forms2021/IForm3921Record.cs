/*
 * Declares the members that one Form 3921 record exposes to its database operations class: the
 * transferor and employee blocks, the option dates and the per-share prices. Nullable types let
 * each box stay empty, and DateTime comes from the System import.
 */
using System;

namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 3921 record as its database operations class reads and writes it.
    /// </summary>
    public interface IForm3921Record
    {
        long Id { get; set; }
        /// <summary>
        /// If such a flag is handed to Generate.ApplyDataToPage as a check box value, only true
        /// checks the box; null and false both leave it blank.
        /// </summary>
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string TRANSFERORS_Name1_ { get; set; }
        string TRANSFERORS_address_1_ { get; set; }
        string TRANSFERORS_address_2_ { get; set; }
        string TRANSFERORS_city_ { get; set; }
        string TRANSFERORS_country_code_ { get; set; }
        string TRANSFERORS_ZIP_code_ { get; set; }
        string TRANSFERORS_TIN_ { get; set; }
        string EMPLOYEES_TIN_ { get; set; }
        string EMPLOYEES_Name1_ { get; set; }
        string EMPLOYEES_Name2_ { get; set; }
        string EMPLOYEES_address_1_ { get; set; }
        string EMPLOYEES_city_ { get; set; }
        string EMPLOYEES_state_ { get; set; }
        string EMPLOYEES_country_ { get; set; }
        string EMPLOYEES_ZIP_ { get; set; }
        DateTime? Date_option_granted_ { get; set; }
        DateTime? Date_option_exercised_ { get; set; }
        /// <summary>
        /// If given to Generate.Format, a per-share decimal of 12.5 prints as "12.50", and a null
        /// prints as an empty string.
        /// </summary>
        decimal? Exercise_price_PerShare_ { get; set; }
        decimal? FMV_PerShare_exercise_date_ { get; set; }
        /// <summary>
        /// The share count is text, not a number, so Generate.Format returns it unchanged.
        /// </summary>
        string No_shares_transferred_ { get; set; }
        string Other_than_transferor_info_ { get; set; }
        string Account_number_ { get; set; }
        string TRANSFERORS_telephone_number_ { get; set; }
        string TRANSFERORS_state_ { get; set; }
        string TRANSFERORS_email_ { get; set; }
        string EMPLOYEES_email_ { get; set; }
        string EMPLOYEES_phone_ { get; set; }
        string TRANSFERORS_phone_ { get; set; }
    }
}
