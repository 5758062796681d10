namespace FireFormInterfaces.Forms2021
{
    /// <summary>
    /// A Form W-3C record. Its members come with the form's data class.
    /// </summary>
    public interface IW_3C
    {
    }
}
