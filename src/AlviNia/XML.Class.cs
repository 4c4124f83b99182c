using System;
using System.Runtime.InteropServices;

namespace AlviNia;

[ComVisible(true)]
[ClassInterface(ClassInterfaceType.None)]
[ComDefaultInterface(typeof(XML._XML))]
[ProgId("AlviNia.XML")]
public partial class XML
{
    /// <summary>The reason the last failing member gave.</summary>
    public string LastError { get; set; } = "";

    /// <summary>The current invoice; null until one is created or loaded.</summary>
    internal iXML.ZUGFeRD Invoice;

    /// <summary>The invoice standard given to the constructor.</summary>
    internal iXML.ZUGFeRDVersion Standard = iXML.ZUGFeRDVersion.Version2;

    /// <summary>COM creates the class through this constructor.</summary>
    public XML() { }

    public XML(string LicenseKey, iXML.ZUGFeRDVersion ZUGFeRDInvoiceStandard = iXML.ZUGFeRDVersion.Version2)
    {
        Standard = ZUGFeRDInvoiceStandard;
    }
}
