/*
 * Flattens one W_2C object into an ordered list of named, typed field entries for code that
 * consumes FieldData rather than the class's own properties. ToFieldData is the only member here:
 * it reads each property once and wraps it in a FieldDataString, FieldDataDecimal or
 * FieldDataBool, chosen per field, with a fixed name literal. The order runs: employer details,
 * employee details, paired amounts, the lettered 12 groups, flags, the lettered Other groups, two
 * state/local blocks, then trailing fields. Nothing is filtered, validated or cached, so every
 * call yields the same 118 entries in the same order.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

using FireFormInterfaces;
using FireFormInterfaces.Forms2021;
using LanviLor;

namespace RalriTo.Forms2021
{
	public partial class W_2C : IW_2C
	{
        /// <summary>
        /// Builds the result by unconditional appends, with no branches, loops or early exits, so
        /// the entry count (118) and order never depend on the property values. Empty, null or zero
        /// values still produce an entry carrying that value; any handling of them is left to the
        /// consumer. Each Name is a hand-written literal, independent of the property it reads, so
        /// renaming a property does not change the key consumers see, while editing a literal does.
        /// The method does not check for duplicate names, so a copy-paste slip here would go
        /// unnoticed.
        /// </summary>
        public List<FieldData> ToFieldData()
        {
            // A new list is created on every call and nothing else keeps it, so the caller owns
            // the result and may reorder or extend it without affecting this object or later
            // calls. Calling the method twice gives two separate lists built from the property
            // values at each call.
            List<FieldData> toReturn = new List<FieldData>();

          
                // The first ten entries, up to Employers_email_#, are all string entries for the
                // Employers_ properties. The naming pattern is the property name plus a trailing
                // "#": for example, property Employers_name_ gives the key "Employers_name_#".
                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_FED_EIN_#",
                    Value = this.Employers_FED_EIN_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_name_#",
                    Value = this.Employers_name_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_address1_#",
                    Value = this.Employers_address1_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_address2_#",
                    Value = this.Employers_address2_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_city_#",
                    Value = this.Employers_city_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_state_#",
                    Value = this.Employers_state_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_code_#",
                    Value = this.Employers_code_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_country_#",
                    Value = this.Employers_country_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_phone_#",
                    Value = this.Employers_phone_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_email_#",
                    Value = this.Employers_email_
                });

                // Thirteen string entries for the Employees_ properties follow, through
                // Employees_email_#. Initiat_ and Suff_ sit between the first and last name and
                // between last name and address, so the list keeps that on-screen order rather
                // than grouping by prefix.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_SSN_#",
                    Value = this.Employees_SSN_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_first_#",
                    Value = this.Employees_first_
                });

                // Initiat_ gets a short key, "Initiat_#", with no Employees_ prefix, even though
                // it sits inside the employee block. A lookup by prefix such as "Employees_" would
                // therefore miss it. The same applies to Suff_#.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Initiat_#",
                    Value = this.Initiat_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_last_#",
                    Value = this.Employees_last_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Suff_#",
                    Value = this.Suff_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_address1_#",
                    Value = this.Employees_address1_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_address2_#",
                    Value = this.Employees_address2_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_city_#",
                    Value = this.Employees_city_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_state_#",
                    Value = this.Employees_state_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_code_#",
                    Value = this.Employees_code_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_country_#",
                    Value = this.Employees_country_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_phone_#",
                    Value = this.Employees_phone_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_email_#",
                    Value = this.Employees_email_
                });

                // From here through Nonqualified_457_corr_# come twenty decimal entries, each a
                // _prev_ then _corr_ pair for the same quantity. Keeping each pair adjacent, with
                // _prev_ first, means a consumer reading the list in order sees the two values
                // together. Any reordering should keep both halves of a pair next to each other.
                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Wages_tips_prev_#",
                    Value = this.Wages_tips_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Wages_tips_corr_#",
                    Value = this.Wages_tips_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Federal_tax_withheld_prev_#",
                    Value = this.Federal_tax_withheld_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Federal_tax_withheld_corr_#",
                    Value = this.Federal_tax_withheld_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Social_security_wages_prev_#",
                    Value = this.Social_security_wages_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Social_security_wages_corr_#",
                    Value = this.Social_security_wages_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Social_security_withheld_prev_#",
                    Value = this.Social_security_withheld_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Social_security_withheld_corr_#",
                    Value = this.Social_security_withheld_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Medicare_wages_prev_#",
                    Value = this.Medicare_wages_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Medicare_wages_corr_#",
                    Value = this.Medicare_wages_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Medicare_tax_withheld_prev_#",
                    Value = this.Medicare_tax_withheld_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Medicare_tax_withheld_corr_#",
                    Value = this.Medicare_tax_withheld_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Social_security_tips_prev_#",
                    Value = this.Social_security_tips_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Social_security_tips_corr_#",
                    Value = this.Social_security_tips_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Allocated_tips_prev_#",
                    Value = this.Allocated_tips_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Allocated_tips_corr_#",
                    Value = this.Allocated_tips_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Dependent_care_prev_#",
                    Value = this.Dependent_care_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Dependent_care_corr_#",
                    Value = this.Dependent_care_corr_
                });

                // The digits in Nonqualified_457_prev_ are part of the name; only the
                // leading-digit names in the next block need a leading underscore on the property.
                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Nonqualified_457_prev_#",
                    Value = this.Nonqualified_457_prev_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Nonqualified_457_corr_#",
                    Value = this.Nonqualified_457_corr_
                });

                // The four lettered 12 groups (a to d) each add four entries: the code pair as
                // strings, then the amount pair as decimals, 16 in all. C# identifiers cannot
                // start with a digit, so each property carries a leading underscore that the key
                // drops: _12_code_a_prev_ becomes "12_code_a_prev_#".
                toReturn.Add(new FieldDataString()
                {
                    Name = "12_code_a_prev_#",
                    Value = this._12_code_a_prev_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "12_code_a_corr_#",
                    Value = this._12_code_a_corr_
                });

                // The word order differs from the code entries just above: codes read
                // 12_code_a_prev_#, but amounts read 12_prev_amt_a_#, with prev before amt and the
                // letter last. A maintainer building keys from a pattern must follow each form
                // exactly.
                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "12_prev_amt_a_#",
                    Value = this._12_prev_amt_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "12_corr_amt_a_#",
                    Value = this._12_corr_amt_a_
                });

                // Group b repeats group a's four-entry shape with the letter changed. Code keys
                // put the letter before prev/corr, and amount keys put it after.
                toReturn.Add(new FieldDataString()
                {
                    Name = "12_code_b_prev_#",
                    Value = this._12_code_b_prev_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "12_code_b_corr_#",
                    Value = this._12_code_b_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "12_prev_amt_b_#",
                    Value = this._12_prev_amt_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "12_corr_amt_b_#",
                    Value = this._12_corr_amt_b_
                });

                // Group c follows the same four-entry shape as groups a and b. Only the letter in
                // both the key and the property name changes.
                toReturn.Add(new FieldDataString()
                {
                    Name = "12_code_c_prev_#",
                    Value = this._12_code_c_prev_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "12_code_c_corr_#",
                    Value = this._12_code_c_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "12_prev_amt_c_#",
                    Value = this._12_prev_amt_c_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "12_corr_amt_c_#",
                    Value = this._12_corr_amt_c_
                });

                // Group d closes the lettered 12 entries. Adding a group e would mean four more
                // appends in this same shape, each with both the letter and the
                // underscore-prefixed property name updated.
                toReturn.Add(new FieldDataString()
                {
                    Name = "12_code_d_prev_#",
                    Value = this._12_code_d_prev_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "12_code_d_corr_#",
                    Value = this._12_code_d_corr_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "12_prev_amt_d_#",
                    Value = this._12_prev_amt_d_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "12_corr_amt_d_#",
                    Value = this._12_corr_amt_d_
                });

                // These six entries are the only run of FieldDataBool in the list; the one other
                // bool entry is Corrected_SSN_# near the end. There are three _prev_/_corr_ pairs,
                // each holding the flag's property value as read.
                toReturn.Add(new FieldDataBool()
                {
                    Name = "Statutory_employee_prev_#",
                    Value = this.Statutory_employee_prev_
                });

                toReturn.Add(new FieldDataBool()
                {
                    Name = "Statutory_employee_corr_#",
                    Value = this.Statutory_employee_corr_
                });

                toReturn.Add(new FieldDataBool()
                {
                    Name = "Retirement_plan_prev_#",
                    Value = this.Retirement_plan_prev_
                });

                toReturn.Add(new FieldDataBool()
                {
                    Name = "Retirement_plan_corr_#",
                    Value = this.Retirement_plan_corr_
                });

                toReturn.Add(new FieldDataBool()
                {
                    Name = "Thirdparty_sick_pay_prev_#",
                    Value = this.Thirdparty_sick_pay_prev_
                });

                toReturn.Add(new FieldDataBool()
                {
                    Name = "Thirdparty_sick_pay_corr_#",
                    Value = this.Thirdparty_sick_pay_corr_
                });

                // The lettered Other groups (a to c) each contribute four entries: a _prev_/_corr_
                // pair of strings, then a _prev_/_corr_ pair of decimal amounts, 12 in all. Here
                // the letter comes last in every key, for example "Other_amt_corr_a_#". That
                // differs from the 12 groups, whose code keys put the letter before prev/corr.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Other_prev_a_#",
                    Value = this.Other_prev_a_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Other_corr_a_#",
                    Value = this.Other_corr_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Other_amt_prev_a_#",
                    Value = this.Other_amt_prev_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Other_amt_corr_a_#",
                    Value = this.Other_amt_corr_a_
                });

                // Group b repeats group a's four-entry shape; only the trailing letter changes in
                // both the key and the property name.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Other_prev_b_#",
                    Value = this.Other_prev_b_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Other_corr_b_#",
                    Value = this.Other_corr_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Other_amt_prev_b_#",
                    Value = this.Other_amt_prev_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Other_amt_corr_b_#",
                    Value = this.Other_amt_corr_b_
                });

                // Group c completes the Other entries. Its four appends follow the same order as
                // groups a and b: strings first, then amounts, with _prev_ before _corr_ in each
                // pair.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Other_prev_c_#",
                    Value = this.Other_prev_c_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Other_corr_c_#",
                    Value = this.Other_corr_c_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Other_amt_prev_c_#",
                    Value = this.Other_amt_prev_c_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Other_amt_corr_c_#",
                    Value = this.Other_amt_corr_c_
                });

                // The state/local block for letter a runs fourteen entries: State and
                // Employers_state_ID pairs as strings, then four decimal pairs (state wages, state
                // income tax, local wages, local income tax), then a Locality_name string pair.
                // The key Employers_state_ID_prev_no_a_# puts "no" after prev/corr, unlike the
                // other keys in this block.
                toReturn.Add(new FieldDataString()
                {
                    Name = "State_prev_a_#",
                    Value = this.State_prev_a_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "State_corr_a_#",
                    Value = this.State_corr_a_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_state_ID_prev_no_a_#",
                    Value = this.Employers_state_ID_prev_no_a_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_state_ID_corr_no_a_#",
                    Value = this.Employers_state_ID_corr_no_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "State_wages_tips_prev_a_#",
                    Value = this.State_wages_tips_prev_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "State_wages_tips_corr_a_#",
                    Value = this.State_wages_tips_corr_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "State_income_tax_prev_a_#",
                    Value = this.State_income_tax_prev_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "State_income_tax_corr_a_#",
                    Value = this.State_income_tax_corr_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Local_wages_tips_prev_a_#",
                    Value = this.Local_wages_tips_prev_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Local_wages_tips_corr_a_#",
                    Value = this.Local_wages_tips_corr_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Local_income_tax_prev_a_#",
                    Value = this.Local_income_tax_prev_a_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Local_income_tax_corr_a_#",
                    Value = this.Local_income_tax_corr_a_
                });

                // Locality_name closes block a as strings, after the decimal pairs rather than
                // next to the State pair, so a reader walking the list must not assume strings and
                // decimals are grouped separately within a block.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Locality_name_prev_a_#",
                    Value = this.Locality_name_prev_a_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Locality_name_corr_a_#",
                    Value = this.Locality_name_corr_a_
                });

                // Block b mirrors block a entry for entry, fourteen appends in the same order and
                // with the same types, changing only the trailing letter. Keeping the two blocks
                // aligned lets a consumer treat entries at matching offsets as the same field for
                // a different letter.
                toReturn.Add(new FieldDataString()
                {
                    Name = "State_prev_b_#",
                    Value = this.State_prev_b_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "State_corr_b_#",
                    Value = this.State_corr_b_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_state_ID_prev_no_b_#",
                    Value = this.Employers_state_ID_prev_no_b_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_state_ID_corr_no_b_#",
                    Value = this.Employers_state_ID_corr_no_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "State_wages_tips_prev_b_#",
                    Value = this.State_wages_tips_prev_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "State_wages_tips_corr_b_#",
                    Value = this.State_wages_tips_corr_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "State_income_tax_prev_b_#",
                    Value = this.State_income_tax_prev_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "State_income_tax_corr_b_#",
                    Value = this.State_income_tax_corr_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Local_wages_tips_prev_b_#",
                    Value = this.Local_wages_tips_prev_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Local_wages_tips_corr_b_#",
                    Value = this.Local_wages_tips_corr_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Local_income_tax_prev_b_#",
                    Value = this.Local_income_tax_prev_b_
                });

                toReturn.Add(new FieldDataDecimal()
                {
                    Name = "Local_income_tax_corr_b_#",
                    Value = this.Local_income_tax_corr_b_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Locality_name_prev_b_#",
                    Value = this.Locality_name_prev_b_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Locality_name_corr_b_#",
                    Value = this.Locality_name_corr_b_
                });

                // The trailing entries are a mixed run of thirteen: the Kind_of_ pairs spell out
                // Previous/Corrected in full instead of using prev/corr. A search on "_prev_"
                // would therefore not find them.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Kind_of_Payer_Previous_#",
                    Value = this.Kind_of_Payer_Previous_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Kind_of_Payer_Corrected_#",
                    Value = this.Kind_of_Payer_Corrected_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Kind_of_Employer_Previous_#",
                    Value = this.Kind_of_Employer_Previous_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Kind_of_Employer_Corrected_#",
                    Value = this.Kind_of_Employer_Corrected_
                });

                // Employers_City_State_Zip_ and Employees_City_State_Zip_ are emitted as their own
                // string entries alongside the separate city, state and code entries above. This
                // method neither derives one from the others nor checks that they agree, so each
                // reflects only its own property.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Employers_City_State_Zip_#",
                    Value = this.Employers_City_State_Zip_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_City_State_Zip_#",
                    Value = this.Employees_City_State_Zip_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_prev_last_#",
                    Value = this.Employees_prev_last_
                });

                // Tax_year_ is passed through as a FieldDataString rather than a numeric entry.
                // Any parsing or range checking of the year is left to whatever reads the list.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Tax_year_#",
                    Value = this.Tax_year_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Prev_Initiat_#",
                    Value = this.Prev_Initiat_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_prev_name_#",
                    Value = this.Employees_prev_name_
                });

                // Corrected_SSN_ is the one FieldDataBool outside the earlier flag block, placed
                // among the previous-name strings. A consumer that picks entry types by position
                // rather than by runtime type would misread it.
                toReturn.Add(new FieldDataBool()
                {
                    Name = "Corrected_SSN_#",
                    Value = this.Corrected_SSN_
                });

                toReturn.Add(new FieldDataString()
                {
                    Name = "Prev_suff_#",
                    Value = this.Prev_suff_
                });

                // Employees_prev_SSN_ is the last entry appended, so it is always at index 117 of
                // the 118-entry list. Appending new fields after it keeps the indexes of all
                // existing entries unchanged, whereas inserting earlier shifts everything that
                // follows.
                toReturn.Add(new FieldDataString()
                {
                    Name = "Employees_prev_SSN_#",
                    Value = this.Employees_prev_SSN_
                });


                // The list returned is fully populated, with no entry omitted.
                return toReturn;
        }

    }
}
