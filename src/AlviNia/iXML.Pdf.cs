namespace AlviNia;

public partial interface iXML
{
    /// <summary>A file embedded in a PDF (get_PDFAttachments, LoadPDF2Mem).</summary>
    public partial class PDFAttachment
    {
        public string FileName = "", Description = "", MimeType = "";
        /// <summary>Alternative, Source, Data, Supplement or Unspecified.</summary>
        public string AFRelationship = "";
        public byte[] Data;
    }
}
