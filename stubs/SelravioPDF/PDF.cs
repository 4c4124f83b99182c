// Stand-in for the maker's PDF library SelravioPDF.NET, which is not available here. It holds
// only the members this project calls: the attachment type and the static signing call.
using System;
using System.Security.Cryptography.X509Certificates;

namespace SelravioPDF.NET;

public partial class PDF
{
    /// <summary>A file embedded in a PDF.</summary>
    public class File_Attachment
    {
        public string FileName = "";
        public string Description = "";
        public string MimeType = "";
        public byte[] FileData;
    }
}
