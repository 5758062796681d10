/*
 * Declares the members that one Form 3922 record exposes to its database operations class: the
 * corporation and employee blocks, three dates and four decimal amounts. Nullable types let any
 * box stay empty.
 */
using System;

namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 3922 record as its database operations class reads and writes it.
    /// </summary>
    public interface IForm3922
    {
        /// <summary>
        /// This matches IId.Id in type and accessors, yet IForm3922 does not extend IId.
        /// </summary>
        long Id { get; set; }
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string EMPLOYEES_Name1_ { get; set; }
        string EMPLOYEES_Name2_ { get; set; }
        string No_shares_transferred_ { get; set; }
        string EMPLOYEES_state_ { get; set; }
        string EMPLOYEES_city_ { get; set; }
        string EMPLOYEES_country_ { get; set; }
        string EMPLOYEES_ZIP_ { get; set; }
        string Account_number_ { get; set; }
        decimal? FMV_PerShare_exercise_date_ { get; set; }
        /// <summary>
        /// Generate.Format writes these dates as MM/dd/yyyy under the invariant culture, so a month
        /// or day below 10 gets a leading zero; a null becomes an empty string.
        /// </summary>
        DateTime? Date_option_exercised_ { get; set; }
        DateTime? Date_option_granted_ { get; set; }
        string CORPORATIONS_name1_ { get; set; }
        string CORPORATIONS_city_ { get; set; }
        string CORPORATIONS_state_ { get; set; }
        string CORPORATIONS_country_code_ { get; set; }
        string CORPORATIONS_ZIP_code_ { get; set; }
        string CORPORATIONS_telephone_number_ { get; set; }
        string CORPORATIONS_TIN_ { get; set; }
        string EMPLOYEES_TIN_ { get; set; }
        /// <summary>
        /// Generate.Format gives each amount exactly two places, so 1500 prints as "1500.00" and
        /// 0.125 prints as "0.13".
        /// </summary>
        decimal? Exercise_price_paid_ { get; set; }
        DateTime? Date_title_transferred_ { get; set; }
        decimal? Exercise_price_PerShare_ { get; set; }
        decimal? Exercise_price_option_ { get; set; }
        string CORPORATIONS_address1_ { get; set; }
        string CORPORATIONS_address2_ { get; set; }
        /// <summary>
        /// The employee has one street line here, while the corporation has two.
        /// </summary>
        string EMPLOYEES_address_ { get; set; }
        string CORPORATIONS_email_ { get; set; }
        string EMPLOYEES_email_ { get; set; }
        string EMPLOYEES_phone_ { get; set; }
        string CORPORATIONS_phone_ { get; set; }
    }
}
