namespace FireFormInterfaces.Forms2021
{
    // Markers of Form 1095-B records: the validations of the other forms ask for a recipient TIN
    // unless the record carries one of these (a 1095-B covered person may have none).

    public interface I_1095_B
    {
    }

    public interface IForm1095B
    {
    }

    public interface IRecipientForm1095B
    {
    }
}
