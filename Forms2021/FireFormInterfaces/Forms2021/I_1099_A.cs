namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form 1099-A record. Its members come with the form's data class.
    /// </summary>
    public interface I_1099_A
    {
    }
}
