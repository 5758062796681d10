// Namespaces that some print classes import or alias and use nothing of.

namespace Forms2021_SharedCode
{
    public static class Formatter
    {
    }
}

namespace FireFormFlatnPDF
{
}

namespace Forms2021_Interfaces
{
}

namespace FireFormFederalLib.Forms2020
{
}

namespace FireFormCode.Base
{
}

namespace FireFormInterfaces.FormTypes
{
}

namespace FireFormInterfaces.Data
{
}
