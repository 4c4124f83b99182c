namespace AlviNia;

public partial interface iXML
{
    /// <summary>A file embedded in a PDF (get_PDFAttachments, LoadPDF2Mem).</summary>
    public partial class PDFAttachment
    {
        public string FileName = "";
        public string Description = "";
        public string MimeType = "";
        /// <summary>Alternative, Source, Data, Supplement or Unspecified.</summary>
        public string AFRelationship = "";
        public byte[] Data;
    }
}
