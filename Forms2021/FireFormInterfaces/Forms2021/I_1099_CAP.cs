/*
 * Declares the fields of one 1099-CAP record: corporation and shareholder contact details, the
 * sale or exchange date, the share count, the classes of stock, the aggregate amount and the
 * calendar year.
 */
using System;

namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-CAP record as its database operations class reads and writes it.
    /// </summary>
    public interface I_1099_CAP
    {
        long Id { get; set; }
        bool? VOID_ { get; set; }
        bool? CORRECTED_ { get; set; }
        string CREDITORS_telephone_number_ { get; set; }
        string Account_number_ { get; set; }
        string CORPORATIONS_Name1_ { get; set; }
        string CORPORATIONS_state_ { get; set; }
        string CORPORATIONS_country_code_ { get; set; }
        string CORPORATIONS_ZIP_code_ { get; set; }
        /// <summary>
        /// Held as text, keeping any leading zeros.
        /// </summary>
        string SHAREHOLDERS_TIN_ { get; set; }
        string SHAREHOLDERS_Name1_ { get; set; }
        string SHAREHOLDERS_Name2_ { get; set; }
        string SHAREHOLDERS_city_ { get; set; }
        string SHAREHOLDERS_country_ { get; set; }
        string SHAREHOLDERS_ZIP_ { get; set; }
        DateTime? Date_sale_exchange_ { get; set; }
        string CORPORATIONS_TIN_ { get; set; }
        /// <summary>
        /// A whole number that is null when blank; the decimal? IsEmpty and comparison helpers do
        /// not take an int? as their receiver.
        /// </summary>
        int? No_shares_exchange_ { get; set; }
        string Box5_ { get; set; }
        string Classes_stock_exchange_ { get; set; }
        string CORPORATIONS_Name2_ { get; set; }
        string CORPORATIONS_city_ { get; set; }
        string CORPORATIONS_address1_ { get; set; }
        string CORPORATIONS_address2_ { get; set; }
        string SHAREHOLDERS_address1_ { get; set; }
        string SHAREHOLDERS_address2_ { get; set; }
        /// <summary>
        /// Null when blank; 0 is an entered amount.
        /// </summary>
        decimal? Aggregate_amount_ { get; set; }
        /// <summary>
        /// The year is held as text.
        /// </summary>
        string For_calendar_year_ { get; set; }
        string SHAREHOLDERS_state_ { get; set; }
        string SHAREHOLDERS_phone_ { get; set; }
        string SHAREHOLDERS_email_ { get; set; }
        string CORPORATIONS_email_ { get; set; }
        string CORPORATIONS_phone_ { get; set; }
    }
}
