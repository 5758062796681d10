namespace FireFormInterfaces.Forms2021
{
    // The choice boxes of the forms. NoSelection (0) leaves the box blank on the printed form; the
    // other members are the IRS's codes of that box, numbered in the order the form shows them.

    /// <summary>Form 5498-SA, box 5: the kind of account.</summary>
    public enum e_5498_SAType_of_account_
    {
        NoSelection = 0,
        HSA = 1,
        Archer_MSA = 2,
        MA_MSA = 3
    }

    /// <summary>Form 5498, box 7: the kind of account.</summary>
    public enum e_5498Type_of_account_
    {
        NoSelection = 0,
        IRA = 1,
        SEP = 2,
        SIMPLE = 3,
        Roth_IRA = 4
    }

    /// <summary>Form 1099-Q, box 5: the program the distribution is from.</summary>
    public enum e_1099_QDistribution_from_
    {
        NoSelection = 0,
        Private = 1,
        State = 2,
        Coverdell_ESA = 3
    }

    /// <summary>Form 1099-LTC, box 3: the kind of payments.</summary>
    public enum e_1099_LTCType_Payments_
    {
        NoSelection = 0,
        Per_diem = 1,
        Reimbursed_amount = 2
    }

    /// <summary>Form 1099-SA, box 5: the kind of account.</summary>
    public enum e_1099_SAType_of_account_
    {
        NoSelection = 0,
        HSA = 1,
        Archer_MSA = 2,
        MA_MSA = 3
    }
}
