/*
 * Declares the COM-visible contract of the partial XML class as an interface nested inside that
 * same class, with a dispatch number on every member so late-bound callers such as scripts or VBA
 * can reach them. The signatures cover invoice-style content (parties, trade items, taxes, totals,
 * payment terms, referenced documents) and file work on XML, CSV and PDF paths or streams. Members
 * follow a few shapes: get_/set_ pairs keyed by an index, Add/Write methods taking strings with
 * empty-string defaults, and Get/Read methods that hand several values back through ref
 * parameters. Because the class also implements ISerializable and IDisposable, GetObjectData and
 * Dispose declared here are the same methods those .NET interfaces require.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO.Compression;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography;
using System.Security.Cryptography.Xml;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using SelravioPDF;
using SelravioPDF.NET;
using System.Runtime.Serialization;
using System.Windows.Forms.VisualStyles;
using System.Runtime.InteropServices.ComTypes;
using System.Security.Permissions;
using System.IO;

namespace AlviNia
{
    public partial class XML : XML._XML, iXML, ISerializable, IDisposable
    {
        /// <summary>
        /// ComVisible plus a fixed Guid gives this interface one identity in the exported type
        /// library. Clients bound against it depend on that Guid and on every DispId below.
        /// Changing either, or reusing a number for a different member, leaves existing COM callers
        /// unable to bind or pointed at the wrong method, so new members need new, unused numbers.
        /// </summary>
        [ComVisible(true)]
        [Guid("06584123-BA3C-4513-81F9-EB61A50262A8")]
        public interface _XML
        {
            /// <summary>
            /// The parameter list matches UnhandledExceptionEventHandler (object sender,
            /// UnhandledExceptionEventArgs args). The implementing method can therefore be
            /// subscribed to AppDomain.UnhandledException and also stay callable through COM under
            /// DispId 1.
            /// </summary>
            [DispId(1)]
            void MyHandler(object sender, UnhandledExceptionEventArgs args);
            /// <summary>
            /// Description and the other ref strings are passed by reference, so the callee can
            /// assign them and the caller's variables see the result. The
            /// Optional/DefaultParameterValue pair lets COM callers leave out trailing ref slots.
            /// DiscountBasisAmount is the only by-value argument and uses the C# "= """ default,
            /// because it comes last and is not a ref.
            /// </summary>
            [DispId(3)]
            void TradePaymentTerm(int Index, ref string Description, [Optional, DefaultParameterValue("")] ref string ActualDiscountAmount, [Optional, DefaultParameterValue("")] ref string CalculationPercent, [Optional, DefaultParameterValue("")] ref string DirectDebitMandateID, [Optional, DefaultParameterValue("")] ref string BasisDateTime, [Optional, DefaultParameterValue("")] ref string BasisPeriod, [Optional, DefaultParameterValue("")] ref string DueDate, string DiscountBasisAmount = "");
            /// <summary>
            /// The argument is named as an ID, while get_Trade_Item at DispId 16 takes a positional
            /// Index. Callers must not mix the two kinds of key when addressing the same line.
            /// </summary>
            [DispId(7)]
            iXML.TradeItem get_SingleTradeItem(int Trade_Item_ID);
            /// <summary>
            /// The getter returns the URI string and fills schemeID through its ref slot. UseSeller
            /// defaults to true in both the getter and the setter. In set_ the flag is moved to the
            /// end so that URI and schemeID stay required while the flag can be omitted.
            /// </summary>
            [DispId(10)]
            string get_URIUniversalCommunication([Optional, DefaultParameterValue(true)] bool UseSeller, [Optional, DefaultParameterValue("")] ref string schemeID);
            [DispId(11)]
            void set_URIUniversalCommunication(string URI, string schemeID, bool UseSeller = true);
            /// <summary>
            /// Takes no party flag, unlike the get/set pair that share this group, so callers
            /// cannot direct it at one side through its arguments.
            /// </summary>
            [DispId(12)]
            void remove_URIUniversalCommunication();
            /// <summary>
            /// The count and array forms at DispIds 14 and 15 take the same TradeItem integer, so a
            /// caller can size a loop over the returned array or over get_Trade_ItemAllowance at
            /// DispId 30.
            /// </summary>
            [DispId(14)]
            int get_Trade_ItemAllowanceChargeCount(int TradeItem);
            [DispId(15)]
            iXML.AppliedTradeAllowanceCharge[] get_Trade_ItemAllowanceCharges(int TradeItem);
            /// <summary>
            /// This getter and its setter share DispId 16 and the same Index argument. The same
            /// pairing repeats for DispIds 17, 20–24, 28–34 and 36: the get_ form returns the
            /// value, and the set_ form takes the index first and the new value last.
            /// </summary>
            [DispId(16)]
            iXML.TradeItem get_Trade_Item(int Index);
            [DispId(16)]
            void set_Trade_Item(int Index, iXML.TradeItem value);
            /// <summary>
            /// Passes an iXML.TradeAgreement object across the COM boundary in both directions. The
            /// getter and setter use the same Index that get_Trade_Item uses.
            /// </summary>
            [DispId(17)]
            iXML.TradeAgreement get_Trade_ItemTradeAgreement(int Index);
            [DispId(17)]
            void set_Trade_ItemTradeAgreement(int Index, iXML.TradeAgreement value);
            /// <summary>
            /// Takes only a line index and one ID string, with no scheme or list argument, unlike
            /// addDesignatedProductClassification below.
            /// </summary>
            [DispId(18)]
            void WriteLineItemOriginTradeCountry(int Index, string ID);
            /// <summary>
            /// Only ClassName has a default. listID and listVersionID are plain required strings,
            /// so C# callers must pass them even when they are empty.
            /// </summary>
            [DispId(19)]
            void addDesignatedProductClassification(int Index, string ClassCode, string listID, string listVersionID, string ClassName = "");
            /// <summary>
            /// Description, SellerAssignedID, BuyerAssignedID and ProductName (DispIds 20–23) are
            /// all single strings addressed by the same line Index. Each has a getter and setter
            /// sharing one number.
            /// </summary>
            [DispId(20)]
            string get_Trade_ItemTradeDescription(int Index);
            [DispId(20)]
            void set_Trade_ItemTradeDescription(int Index, string value);
            [DispId(21)]
            string get_Trade_ItemTradeSellerAssignedID(int Index);
            [DispId(21)]
            void set_Trade_ItemTradeSellerAssignedID(int Index, string value);
            [DispId(22)]
            string get_Trade_ItemTradeBuyerAssignedID(int Index);
            [DispId(22)]
            void set_Trade_ItemTradeBuyerAssignedID(int Index, string value);
            [DispId(23)]
            string get_Trade_ItemTradeProductName(int Index);
            [DispId(23)]
            void set_Trade_ItemTradeProductName(int Index, string value);
            [DispId(24)]
            iXML.TradeDelivery get_Trade_ItemTradeDelivery(int Index);
            [DispId(24)]
            void set_Trade_ItemTradeDelivery(int Index, iXML.TradeDelivery value);
            /// <summary>
            /// Count, read and add forms for per-line allowances and charges. The read form at
            /// DispId 26 addresses one entry by ItemIndex plus ChargeIndex, and the add form
            /// returns an int.
            /// </summary>
            [DispId(25)]
            int getItemSpecifiedTradeAllowanceChargeCount(int ItemIndex);
            /// <summary>
            /// isCharge is a ref bool without the Optional attribute, so every caller must supply a
            /// bool variable for it. The six string slots after it can each be omitted by COM
            /// callers and default to an empty string.
            /// </summary>
            [DispId(26)]
            void getItemSpecifiedTradeAllowanceCharge(int ItemIndex, int ChargeIndex, ref bool isCharge, [Optional, DefaultParameterValue("")] ref string CalculationPercent, [Optional, DefaultParameterValue("")] ref string BasisAmount, [Optional, DefaultParameterValue("")] ref string ActualAmount, [Optional, DefaultParameterValue("")] ref string ReasonCode, [Optional, DefaultParameterValue("")] ref string Reason);
            /// <summary>
            /// Takes the same fields as the read form at DispId 26, in the same order, but by value
            /// and with none optional. Every one of the seven arguments must be passed.
            /// </summary>
            [DispId(27)]
            int addItemSpecifiedTradeAllowanceCharge(int ItemIndex, bool isCharge, string CalculationPercent, string BasisAmount, string ActualAmount, string ReasonCode, string Reason);
            [DispId(28)]
            iXML.TradeItemSettlement get_Trade_ItemTradeSettlement(int Index);
            [DispId(28)]
            void set_Trade_ItemTradeSettlement(int Index, iXML.TradeItemSettlement value);
            [DispId(29)]
            iXML.Trade_Tax get_Trade_ItemTradeTax(int Index);
            [DispId(29)]
            void set_Trade_ItemTradeTax(int Index, iXML.Trade_Tax value);
            /// <summary>
            /// Takes two indices, line first and allowance second. The setter adds the value as a
            /// third argument, keeping to the rule that set_ methods take the value last.
            /// </summary>
            [DispId(30)]
            iXML.AppliedTradeAllowanceCharge get_Trade_ItemAllowance(int ItemIndex, int AllowanceIndex);
            [DispId(30)]
            void set_Trade_ItemAllowance(int ItemIndex, int AllowanceIndex, iXML.AppliedTradeAllowanceCharge value);
            [DispId(31)]
            iXML.TradeProduct get_Trade_ItemTradeProduct(int Index);
            [DispId(31)]
            void set_Trade_ItemTradeProduct(int Index, iXML.TradeProduct value);
            [DispId(32)]
            iXML.Attachment get_Trade_ItemTradeReferencedDocument(int Index);
            [DispId(32)]
            void set_Trade_ItemTradeReferencedDocument(int Index, iXML.Attachment value);
            [DispId(33)]
            iXML.DeliveryNoteReferencedDocument get_Trade_ItemTradeDeliveryDocument(int Index);
            [DispId(33)]
            void set_Trade_ItemTradeDeliveryDocument(int Index, iXML.DeliveryNoteReferencedDocument value);
            [DispId(34)]
            iXML.BillingPeriod get_Trade_ItemTradeBillingPeriod(int Index);
            [DispId(34)]
            void set_Trade_ItemTradeBillingPeriod(int Index, iXML.BillingPeriod value);
            /// <summary>
            /// Only ItemIndex and Content are required. ContentCode comes before SubjectCode here,
            /// while AddDocumentNote at DispId 147 takes SubjectCode first, so positional callers
            /// must check the order.
            /// </summary>
            [DispId(35)]
            int Add_Trade_ItemTradeNote(int ItemIndex, string Content, string ContentCode = "", string SubjectCode = "");
            /// <summary>
            /// Moves the whole note array for one line in either direction. get_TradeItemNotes at
            /// DispId 77 returns string[] for a single note instead.
            /// </summary>
            [DispId(36)]
            iXML.TradeItemNote[] get_Trade_ItemTradeNotes(int Index);
            [DispId(36)]
            void set_Trade_ItemTradeNotes(int Index, iXML.TradeItemNote[] value);
            /// <summary>
            /// DispIds 37–42 are getters with no set_ partner. Their return types match several
            /// get_Trade_Item* members above, but their names and numbers differ, so they are
            /// separate entry points.
            /// </summary>
            [DispId(37)]
            iXML.TradeAgreement get_ItemTradeAgreement(int Index);
            [DispId(38)]
            iXML.TradeItemSettlement get_ItemTradeItemSettlement(int Index);
            [DispId(39)]
            iXML.TradeProduct get_TradeItemTradeProduct(int Index);
            [DispId(40)]
            iXML.Attachment get_TradeItemReferencedDocument(int Index);
            [DispId(41)]
            iXML.DeliveryNoteReferencedDocument get_TradeItemDeliveryDocument(int Index);
            [DispId(42)]
            iXML.BillingPeriod get_TradeItemBillingPeriod(int Index);

            /// <summary>
            /// Declared as object rather than iXML.TradeItem. By default an object return marshals
            /// to COM as a VARIANT, which late-bound callers can hold without knowing the concrete
            /// type.
            /// </summary>
            [DispId(43)]
            object GetTradeItemAsObject(int index);
            /// <summary>
            /// In this string overload, every amount after DuePayable defaults to the text "0.00".
            /// A caller that passes only the first three arguments therefore sets the remaining six
            /// to that text. The double overload at DispId 49 has the same order with 0.0 defaults.
            /// COM has no overloading by name, so the exporter gives the later overload a decorated
            /// name and the two DispIds keep them apart.
            /// </summary>
            [DispId(44)]
            void WriteTotals(string NettoTotal, string Total, string DuePayable, string TaxableTotal = "0.00", string TaxTotal = "0.00", string DiscountTotal = "0.00", string Prepaid = "0.00", string RoundingAmount = "0.00", string ChargeTotal = "0.00");
            /// <summary>
            /// Only NettoTotal is a required ref slot. Each later slot can be omitted by COM
            /// callers and then starts from "0.00", except Currency, which starts empty. Currency
            /// has no matching argument in either WriteTotals overload.
            /// </summary>
            [DispId(48)]
            void getTotals(ref string NettoTotal,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string Total,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string DuePayable,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string TaxableTotal,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string TaxTotal,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string DiscountTotal,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string Prepaid,
            [Optional, System.Runtime.InteropServices.DefaultParameterValue("0.00")]
          ref string RoundingAmount, [Optional, DefaultParameterValue("0.00")] ref string ChargeTotal, [Optional, DefaultParameterValue("")] ref string Currency);
            /// <summary>
            /// Same parameter order and names as the string overload at DispId 44. Numeric callers
            /// can use this one without formatting amounts as text first.
            /// </summary>
            [DispId(49)]
            void WriteTotals(double NettoTotal, double Total, double DuePayable, double TaxableTotal = 0.0, double TaxTotal = 0.0, double DiscountTotal = 0.0, double Prepaid = 0.0, double RoundingAmount = 0.0, double ChargeTotal = 0.0);
            /// <summary>
            /// Only Person_Name is required. Department, email, Telephone and FAX default to empty
            /// strings. The seller form at DispId 57 has the same order.
            /// </summary>
            [DispId(50)]
            void WriteBuyerContactPerson(string Person_Name, string Department = "", string email = "", string Telephone = "", string FAX = "");
            [DispId(51)]
            void WriteSellerContactPerson(string Person_Name, string Department = "", string email = "", string Telephone = "", string FAX = "");

            /// <summary>
            /// CompanyName, PostCode, City and Streetline1 are required ref slots. The eight after
            /// them are optional, so a caller can take only the address core. GetShipFromTradeParty
            /// at DispId 53 has the same twelve-slot order.
            /// </summary>
            [DispId(52)]
            void GetShipToTradeParty(ref string CompanyName, ref string PostCode, ref string City, ref string Streetline1, [Optional, DefaultParameterValue("")] ref string Streetline2, [Optional, DefaultParameterValue("")] ref string CountryCode_2Letter_ISO, [Optional, DefaultParameterValue("")] ref string CustomerNo, [Optional, DefaultParameterValue("")] ref string VAT_No, [Optional, DefaultParameterValue("")] ref string Leitweg_ID, [Optional, DefaultParameterValue("")] ref string Streetline3, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDSchemeID);
            [DispId(53)]
            void GetShipFromTradeParty(ref string CompanyName, ref string PostCode, ref string City, ref string Streetline1, [Optional, DefaultParameterValue("")] ref string Streetline2, [Optional, DefaultParameterValue("")] ref string CountryCode_2Letter_ISO, [Optional, DefaultParameterValue("")] ref string CustomerNo, [Optional, DefaultParameterValue("")] ref string VAT_No, [Optional, DefaultParameterValue("")] ref string Leitweg_ID, [Optional, DefaultParameterValue("")] ref string Streetline3, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDSchemeID);
            /// <summary>
            /// The seventh argument here is named LocationID, while the ShipFrom and item variants
            /// call the same position CustomerNo. Positional callers fill the same slot either way,
            /// but named-argument callers must use the exact name for each method.
            /// </summary>
            [DispId(54)]
            void WriteShipToTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string LocationID = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "");
            [DispId(55)]
            void WriteShipFromTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "");
            /// <summary>
            /// Identical to WriteShipFromTradeParty except for the leading ItemID string, which
            /// shifts every later positional argument by one.
            /// </summary>
            [DispId(56)]
            void WriteShipToTradePartyItem(string ItemID, string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "");
            /// <summary>
            /// Buyer and invoicee writers take ten arguments in the same order. WriteSeller at
            /// DispId 59 drops CustomerNo and Leitweg_ID, so its seventh argument is VAT_No and its
            /// eighth is Streetline3. Positional calls copied from the buyer form would put values
            /// in the wrong slots.
            /// </summary>
            [DispId(57)]
            void WriteInvoiceeTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "");
            [DispId(58)]
            void WriteBuyer(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "");
            [DispId(59)]
            void WriteSeller(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string VAT_No = "", string Streetline3 = "");
            /// <summary>
            /// The start and end slots are required refs. DateFormat can be omitted by COM callers
            /// and then starts as "102", the same default the write forms at DispIds 61 and 62 use.
            /// </summary>
            [DispId(60)]
            void GetBillingPeriod(ref string StartDateTime, ref string EndDateTime, [Optional, DefaultParameterValue("102")] ref string DateFormat);
            [DispId(61)]
            void WriteBillingPeriod(string StartDateTime, string EndDateTime, string DateFormat = "102");
            /// <summary>
            /// Per-line form of WriteBillingPeriod, keyed by an int ItemNo placed before the two
            /// date strings.
            /// </summary>
            [DispId(62)]
            void ItemWriteBillingPeriod(int ItemNo, string StartDateTime, string EndDateTime, string DateFormat = "102");
            /// <summary>
            /// The first overload takes a string PositionID at the front, and the overload at
            /// DispId 66 omits it. Both take quantity, price and discount as double but the tax
            /// fields as strings. TaxTypeCode defaults to "VAT" and the other trailing strings
            /// default to empty. Both return an int.
            /// </summary>
            [DispId(65)]
            int AddProduct_Comfort_Quick(string PositionID,
           string ProductName, string ProductDescription, string ProductCode, string ProductNote,
           double BilledQuantity, string QuantityUnit, double GrossPrice_Per_Unit, string CurrencyID,
           double Discount_per_Unit, string DiscountText,
           string TAXPercent = "",
           string TaxTypeCode = "VAT",
           string TaxExemptionReason = "",
           string TAXCategoryCode = "",
           string TotalAmount = "");
            [DispId(66)]
            int AddProduct_Comfort_Quick(string ProductName, string ProductDescription, string ProductCode, string ProductNote,
           double BilledQuantity, string QuantityUnit, double GrossPrice_Per_Unit, string CurrencyID,
           double Discount_per_Unit, string DiscountText,
           string TAXPercent = "",
           string TaxTypeCode = "VAT",
           string TaxExemptionReason = "",
           string TAXCategoryCode = "",
           string TotalAmount = "");
            /// <summary>
            /// Twenty-seven arguments, of which only GlobalID and GlobalIDScheme have defaults.
            /// AllowanceChargeIndicator is the only bool. Every other value, including quantities
            /// and prices, is a string. The overload at DispId 74 is identical except that
            /// PositionID is a string instead of an int.
            /// </summary>
            [DispId(67)]
            int AddProduct_Comfort(
                int PositionID,
                string Note,
                string SellerAssignedID,
                string BilledQuantity,
                string QuantityUnit,
                string ProductName,
                string ProductDescription,
                string GrossPrice,
                string GrossPriceCurrency,
                string BasisQuantity,
                string BasisQuantityUnitCode,
                bool AllowanceChargeIndicator,
                string AllowanceAmount,
                string AllowanceAmountCurrencyID,
                string AllowanceReason,
                string NetPrice,
                string NetPriceCurrencyID,
                string NetPriceBasisQuantity,
                string NetPriceBasisQauntityUnit,
                string TaxTypeCode,
                string TAXCategoryCode,
                string TAXPercent,
                string TaxExemptionReason,
                string TotalAmount,
                string TotalAmountCurrencyID,
                string GlobalID = "",
                string GlobalIDScheme = "");
            /// <summary>
            /// The buyer-assigned and seller-assigned product IDs (DispIds 68 and 69) are keyed by
            /// PositionID. Each pair of getter and setter shares one number, with the value last in
            /// the setter.
            /// </summary>
            [DispId(68)]
            string get_TradeProductBuyerAssignedID(int PositionID);
            [DispId(68)]
            void set_TradeProductBuyerAssignedID(int PositionID, string value);
            [DispId(69)]
            string get_TradeProductSellerAssignedID(int PositionID);
            [DispId(69)]
            void set_TradeProductSellerAssignedID(int PositionID, string value);
            /// <summary>
            /// The write form defaults TypeCode to "VAT" and Reason, ExemptionReasonCode and
            /// CalculatedAmount to empty strings. The read form at DispId 71 has the same slot
            /// order, but its optional TypeCode slot starts empty, not "VAT".
            /// </summary>
            [DispId(70)]
            void WriteItemTradeTax(int ItemIndex, string RateApplicablePercent, string CategoryCode, string Reason = "",
              string ExemptionReasonCode = "", string CalculatedAmount = "", string TypeCode = "VAT");
            /// <summary>
            /// RateApplicablePercent and CategoryCode are required ref slots. The last four are
            /// optional, so a caller can ask for only the rate and category.
            /// </summary>
            [DispId(71)]
            void GetItemTradeTax(int ItemIndex,
            ref string RateApplicablePercent,
            ref string CategoryCode,
            [Optional, DefaultParameterValue("")] ref string Reason,
            [Optional, DefaultParameterValue("")] ref string ExemptionReasonCode,
            [Optional, DefaultParameterValue("")] ref string CalculatedAmount,
            [Optional, DefaultParameterValue("")] ref string TypeCode);
            /// <summary>
            /// Both per-line allowance helpers (DispIds 72 and 73) take the line number first and a
            /// single amount as a string. They return nothing, so no new index is reported back.
            /// </summary>
            [DispId(72)]
            void AddItemAllowancePercent(int Itemno, string AllowancePercent);
            [DispId(73)]
            void AddItemAllowanceBasisAmount(int Itemno, string AllowanceBasisAmount);
            [DispId(74)]
            int AddProduct_Comfort(
           string PositionID,
           string Note,
           string SellerAssignedID,
           string BilledQuantity,
           string QuantityUnit,
           string ProductName,
           string ProductDescription,
           string GrossPrice,
           string GrossPriceCurrency,
           string BasisQuantity,
           string BasisQuantityUnitCode,
           bool AllowanceChargeIndicator,
           string AllowanceAmount,
           string AllowanceAmountCurrencyID,
           string AllowanceReason,
           string NetPrice,
           string NetPriceCurrencyID,
           string NetPriceBasisQuantity,
           string NetPriceBasisQauntityUnit,
           string TaxTypeCode,
           string TAXCategoryCode,
           string TAXPercent,
           string TaxExemptionReason,
           string TotalAmount,
           string TotalAmountCurrencyID,
           string GlobalID = "",
           string GlobalIDScheme = "");

            /// <summary>
            /// Only BilledQuantity, QuantityUnit and ProductName are required, and all amounts are
            /// strings defaulting to empty. Unlike the Comfort variants, there is no tax, allowance
            /// or position argument.
            /// </summary>
            [DispId(75)]
            int AddProduct_Basic(
              string BilledQuantity,
              string QuantityUnit,
              string ProductName,
              string ProductDescription = "",
              string GrossPrice = "",
              string NetPrice = "",
              string NetPriceBasisQuantity = "",
              string CurrencyID = "");
            /// <summary>
            /// NoteIndex and NoteLine use the Optional attribute form. In the setter below, a
            /// required value follows them, and C# does not allow "= 0" defaults before a required
            /// parameter. Omitting both addresses index 0 of each.
            /// </summary>
            [DispId(76)]
            string get_TradeItemNoteLine(int TradeItemIndex, [Optional, DefaultParameterValue(0)] int NoteIndex, [Optional, DefaultParameterValue(0)] int NoteLine);
            [DispId(76)]
            void set_TradeItemNoteLine(int TradeItemIndex, [Optional, DefaultParameterValue(0)] int NoteIndex, [Optional, DefaultParameterValue(0)] int NoteLine, string value);
            /// <summary>
            /// Returns the lines of one note as a string array, while get_TradeItemNoteObject at
            /// DispId 78 returns the same note as an iXML.TradeItemNote. Both default NoteIndex to
            /// 0.
            /// </summary>
            [DispId(77)]
            string[] get_TradeItemNotes(int TradeItemIndex, int NoteIndex = 0);
            [DispId(78)]
            iXML.TradeItemNote get_TradeItemNoteObject(int TradeItemIndex, int NoteIndex = 0);
            /// <summary>
            /// The allowance count and array here (DispIds 79 and 80) take TradeItemIndex. They sit
            /// beside get_Trade_ItemAllowanceCount and get_Trade_ItemAllowanceCharges at DispIds 14
            /// and 15, which have the same shapes under different names.
            /// </summary>
            [DispId(79)]
            int get_TradeItemAllowanceCount(int TradeItemIndex);
            [DispId(80)]
            iXML.AppliedTradeAllowanceCharge[] get_TradeItemAllowances(int TradeItemIndex);
            [DispId(81)]
            int get_TradeItemNotesCount(int TradeItemIndex);
            /// <summary>
            /// Each of these three getters takes one bool, named Buyer, that chooses between the
            /// two parties. No default is given, so callers must always pass it.
            /// </summary>
            [DispId(89)]
            string get_OrderNumber(bool Buyer);
            [DispId(90)]
            string get_VATNumber(bool Buyer);
            [DispId(91)]
            string get_TAXNumber(bool Buyer);
            /// <summary>
            /// Payment means by index: DispId 93 returns the whole object, DispId 94 the enum code,
            /// and DispId 95 the code as an int.
            /// </summary>
            [DispId(93)]
            iXML.PaymentMeans get_InvoicePaymentMeans(int Index);
            [DispId(94)]
            iXML.Payment_Means get_InvoicePaymentMeansCode(int Index);
            [DispId(95)]
            int get_InvoicePaymentMeansCodeINT(int Index);
            /// <summary>
            /// The IBAN, BIC, bank name and account name getters (DispIds 96–99) each need both the
            /// Index and the UseCreditor flag. Neither argument has a default.
            /// </summary>
            [DispId(96)]
            string get_InvoicePaymentMeansIBAN(int Index, bool UseCreditor);
            [DispId(97)]
            string get_InvoicePaymentMeansBIC(int Index, bool UseCreditor);
            [DispId(98)]
            string get_InvoicePaymentMeansBankName(int Index, bool UseCreditor);
            [DispId(99)]
            string get_InvoicePaymentMeansAccountName(int Index, bool UseCreditor);
            /// <summary>
            /// The object is passed by reference. In COM this becomes a VARIANT pointer, and the
            /// callee may replace the reference the caller holds.
            /// </summary>
            [DispId(102)]
            void setZUGFeRD_StructureOBJ(ref object ZugferdObj);
            /// <summary>
            /// Reads and writes one summation amount chosen by the iXML.SummationType enum. The
            /// write form takes the amount first and the enum second, with CurrencyID optional.
            /// </summary>
            [DispId(103)]
            string GetMonetarySummation(iXML.SummationType SummationType);
            [DispId(104)]
            void AddMonetarySummation(string Amount, iXML.SummationType SummationType, string CurrencyID = "");
            /// <summary>
            /// Payment-term description and date are addressed by the same Index. PaymentTermsCount
            /// at DispId 107 gives a bound for looping, and removeTradePaymentTerms takes no index.
            /// </summary>
            [DispId(105)]
            string get_PaymentTermsDescription(int Index);
            [DispId(105)]
            void set_PaymentTermsDescription(int Index, string value);
            [DispId(106)]
            string get_PaymentTermsDate(int Index);
            [DispId(106)]
            void set_PaymentTermsDate(int Index, string value);
            [DispId(107)]
            int PaymentTermsCount();
            [DispId(108)]
            void removeTradePaymentTerms();
            /// <summary>
            /// Only Description is required. The eight strings after it default to empty, and
            /// because DueDateFormat has no "102" default here, as other date methods do, callers
            /// give the format explicitly.
            /// </summary>
            [DispId(109)]
            void AddTradePaymentTerms(string Description, string DueDate = "", string DueDateFormat = "", string DirectDebitMandateID = "", string PeriodUnit = "", string Period = "", string DiscountPercent = "", string DiscountAmount = "", string BasisOfDiscountAmount = "");
            [DispId(110)]
            int LogisticsServiceChargesCount();
            /// <summary>
            /// Description, AppliedAmount, AppliedAmountCurrencyID, CategoryCode and
            /// ApplicablePercent are ref slots. TypeCode sits between them but is passed by value,
            /// so it is an input and nothing is returned through it.
            /// </summary>
            [DispId(111)]
            void GetLogisticsServiceCharge(int Index, ref string Description, ref string AppliedAmount, ref string AppliedAmountCurrencyID, string TypeCode, ref string CategoryCode, ref string ApplicablePercent);
            [DispId(112)]
            void AddLogisticsServiceCharge(string Description, string AppliedAmount, string AppliedAmountCurrencyID, string TypeCode, string CategoryCode, string ApplicablePercent);
            [DispId(113)]
            void AddItemIncludedTradeTax(int ItemIndex, string CalculatedAmount, string TypeCode, string CategoryCode, string RateApplicablePercent, string ExemptionReason = "", string ExemptionReasonCode = "");
            /// <summary>
            /// The first eight arguments after ChargeIndicator are required. Reason,
            /// CalculationPercent, ReasonCode and SequenceNumeric default to empty strings.
            /// </summary>
            [DispId(114)]
            void AddTradeAllowanceCharge(bool ChargeIndicator, string BasisAmount, string BasisAmountCurrencyID, string ActualAmount, string ActualAmountCurrencyID, string TypeCode, string CategoryCode,
              string TAXRateApplicablePercent, string Reason = "", string CalculationPercent = "",
              string ReasonCode = "", string SequenceNumeric = "");
            /// <summary>
            /// The four header-tax pairs (DispIds 116–119) take a 64-bit long Index, while most
            /// other indexed members here take int. Callers must pass the matching integer width.
            /// </summary>
            [DispId(116)]
            string get_TradeTaxBasisAmount(long Index);
            [DispId(116)]
            void set_TradeTaxBasisAmount(long Index, string value);
            [DispId(117)]
            string get_TradeTaxPercent(long Index);
            [DispId(117)]
            void set_TradeTaxPercent(long Index, string value);
            [DispId(118)]
            string get_TradeTaxType(long Index);
            [DispId(118)]
            void set_TradeTaxType(long Index, string value);
            [DispId(119)]
            string get_TradeTaxCategory(long Index);
            [DispId(119)]
            void set_TradeTaxCategory(long Index, string value);
            /// <summary>
            /// SpecifiedAdvancePaymentCount bounds the index argument of DispIds 121 and 122. The
            /// TaxCount slot of DispId 122 bounds the TaxIndex argument of DispId 121.
            /// </summary>
            [DispId(120)]
            int SpecifiedAdvancePaymentCount();
            [DispId(121)]
            void GetSpecifiedAdvancePaymentTax(int index, int TaxIndex, ref string CalculatedAmount, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string ExemptionReason, [Optional, DefaultParameterValue("")] ref string CategoryCode, [Optional, DefaultParameterValue("")] ref string RateApplicablePercent);
            /// <summary>
            /// PaidAmount is the only required ref slot. TaxCount defaults to 0 for COM callers
            /// that leave it out, and ReceivedDateFormat starts as "102" while InvoiceDateFormat
            /// starts empty.
            /// </summary>
            [DispId(122)]
            void GetSpecifiedAdvancePayment(int index, ref string PaidAmount, [Optional, DefaultParameterValue(0)] ref int TaxCount, [Optional, DefaultParameterValue("")] ref string ReceivedDate, [Optional, DefaultParameterValue("102")] ref string ReceivedDateFormat, [Optional, DefaultParameterValue("")] ref string InvoiceNumber, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string InvoiceDate, [Optional, DefaultParameterValue("")] ref string InvoiceDateFormat);
            /// <summary>
            /// PaidAmount and CalculatedTAXAmount are required. Among the defaults,
            /// ReceivedDateFormat is "102", TAXTypeCode is "VAT" and TAXCategoryCode is "S", so
            /// omitting them does not produce empty tax codes.
            /// </summary>
            [DispId(123)]
            void AddSpecifiedAdvancePayment(string PaidAmount, string CalculatedTAXAmount, string ReceivedDate = "", string ReceivedDateFormat = "102", string TAXRatePercent = "", string TAXExemptionReason = "", string TAXTypeCode = "VAT", string TAXCategoryCode = "S", string InvoiceNumber = "", string TypeCode = "", string InvoiceDate = "", string InvoiceDateFormat = "");
            /// <summary>
            /// The seven amount and code arguments are required. ExemptionReason, TaxPointDate,
            /// TaxPointDateFormat, DueDateTypeCode and ExemptionReasonCode default to empty
            /// strings.
            /// </summary>
            [DispId(124)]
            void AddTradeTax(string CalculatedAmount, string CalculatedAmountCurrencyID, string BasisAmount, string BasisAmountCurrencyID, string TypeCode, string CategoryCode, string ApplicablePercent, string ExemptionReason = "", string TaxPointDate = "", string TaxPointDateFormat = "", string DueDateTypeCode = "", string ExemptionReasonCode = "");
            /// <summary>
            /// The first nine ref slots are required, including the ChargeIndicator bool. The
            /// trailing TaxCount int defaults to 0 and gives the bound for TaxItem in
            /// GetTradeAllowanceChargeTax at DispId 127.
            /// </summary>
            [DispId(126)]
            void GetTradeAllowanceCharge(int Item, ref bool ChargeIndicator, ref string CalculationPercent, ref string BasisAmount, ref string BasisQuantity, ref string BasisQuantityUnitCode, ref string ActualAmount, ref string Reason, ref string ReasonCode, [Optional, DefaultParameterValue("")] ref string SequenceNumeric, [Optional, DefaultParameterValue("")] ref string Currency, [Optional, DefaultParameterValue(0)] ref int TaxCount);
            /// <summary>
            /// Addresses one tax entry by Item and TaxItem. All five ref slots are required, with
            /// no optional trailing values.
            /// </summary>
            [DispId(127)]
            void GetTradeAllowanceChargeTax(int Item, int TaxItem, ref string TaxRate, ref string CategoryCode, ref string TypeCode, ref string TaxReason, ref string CalculatedAmount);
            [DispId(128)]
            iXML.TradeAllowanceCharge get_TradeAllowanceChargeItem(int Item);
            [DispId(128)]
            void set_TradeAllowanceChargeItem(int Item, iXML.TradeAllowanceCharge value);

            /// <summary>
            /// Same item-tax fields as GetItemTradeTax but in a different order, with
            /// ApplicablePercent first and Reason last, and all five required.
            /// </summary>
            [DispId(130)]
            void TradeItemTaxValues(int ItemNo, ref string ApplicablePercent, ref string CalculatedAmount, ref string TypeCode, ref string CategoryCode, ref string Reason);
            [DispId(131)]
            iXML.Trade_Tax get_TradeItemTax(int ItemNo);
            [DispId(132)]
            iXML.TradeTax get_TradeTaxItem(int Item);
            [DispId(132)]
            void set_TradeTaxItem(int Item, iXML.TradeTax value);
            /// <summary>
            /// The enum and string overloads at DispIds 133 and 135 have identical parameter lists
            /// after the first argument. isDirectDebit defaults to false, and every other trailing
            /// value defaults to an empty string.
            /// </summary>
            [DispId(133)]
            void AddPaymentMeans(iXML.Payment_Means Payment_Type, string Comment, string FinancialAccount_IBANID, string AccountName = "", string FinancialAccount_ProprietaryID = "", string BICID = "", string GermanBankleitzahlID = "", string BankName = "", bool isDirectDebit = false, string DirectDebitID = "", string DirectDebitAgencyID = "");
            /// <summary>
            /// DoOverwrite defaults to false. A call that omits it passes false for an existing
            /// OutputCSV path.
            /// </summary>
            [DispId(134)]
            bool SaveAsXeroCSV(string OutputCSV, bool DoOverwrite = false);
            [DispId(135)]
            void AddPaymentMeans(string Payment_Type, string Comment, string FinancialAccount_IBANID, string AccountName = "", string FinancialAccount_ProprietaryID = "", string BICID = "", string GermanBankleitzahlID = "", string BankName = "", bool isDirectDebit = false, string DirectDebitID = "", string DirectDebitAgencyID = "");
            /// <summary>
            /// The card variants at DispIds 136 and 137 take the payment type either as the enum or
            /// as a string, then Comment, CardNumber and CardholderName, all required.
            /// </summary>
            [DispId(136)]
            void AddPaymentMeansCard(iXML.Payment_Means Payment_Type, string Comment, string CardNumber, string CardholderName);
            [DispId(137)]
            void AddPaymentMeansCard(string Payment_Type, string Comment, string CardNumber, string CardholderName);
            /// <summary>
            /// Header delivery date with its format defaulting to "102". SetActualDeliveryDate at
            /// DispId 311 takes the same two pieces under a different name and number.
            /// </summary>
            [DispId(142)]
            void Set_Actual_DeliveryDate(string DeliveryDate, string DeliveryDateFormat = "102");

            /// <summary>
            /// The per-position delivery date is exposed both as an iXML.DocumentDate get/set pair
            /// under DispId 144 and as a string-based setter at DispId 145 that defaults its format
            /// to "102".
            /// </summary>
            [DispId(144)]
            iXML.DocumentDate get_ActualDeliveryDateItem(int Position);
            [DispId(144)]
            void set_ActualDeliveryDateItem(int Position, iXML.DocumentDate value);
            [DispId(145)]
            void setActualDeliveryDateItem(int Position, string DeliveryDateTimeString, string DeliveryDateFormat = "102");
            [DispId(147)]
            void AddDocumentNote(string Content, string SubjectCode = "", string ContentCode = "");
            /// <summary>
            /// DocumentDateFormat has no default here, unlike most date formats in this interface,
            /// so all three leading arguments are required and only LineID can be omitted.
            /// </summary>
            [DispId(148)]
            void AddDeliveryNote(string DocumentID, string DocumentDate, string DocumentDateFormat, string LineID = "");

            /// <summary>
            /// LegalID is a required ref slot, and Schema is optional. The property-style pairs at
            /// DispIds 166 and 167 take Schema as the key instead.
            /// </summary>
            [DispId(164)]
            void ReadSellerLegalID(ref string LegalID, [Optional, DefaultParameterValue("")] ref string Schema);
            [DispId(165)]
            void ReadBuyerLegalID(ref string LegalID, [Optional, DefaultParameterValue("")] ref string Schema);
            [DispId(166)]
            string get_SellerLegalID(string Schema = "");
            /// <summary>
            /// Schema uses the Optional attribute form. The required value comes after it, and C#
            /// allows a default before a required parameter only through these attributes.
            /// </summary>
            [DispId(166)]
            void set_SellerLegalID([Optional, DefaultParameterValue("")] string Schema, string value);
            [DispId(167)]
            string get_BuyerLegalID(string Schema = "");
            [DispId(167)]
            void set_BuyerLegalID([Optional, DefaultParameterValue("")] string Schema, string value);
            /// <summary>
            /// These are true properties. Each accessor pair is exposed under the single DispId on
            /// the property, not as separate get_/set_ methods.
            /// </summary>
            [DispId(180)]
            string ShipToName { get; set; }
            [DispId(181)]
            string ShipFromName { get; set; }
            /// <summary>
            /// Global IDs for buyer and seller take the value first and its type second, both
            /// required.
            /// </summary>
            [DispId(187)]
            void AddBuyerGlobalID(string IDVal, string IDType);
            [DispId(188)]
            void AddSellerGlobalID(string IDVal, string IDType);
            /// <summary>
            /// Only IssuerAssignedID is required. The read form at DispId 190 returns the same
            /// three values through ref slots, with the two date slots optional.
            /// </summary>
            [DispId(189)]
            void AddContractReferencedDocument(string IssuerAssignedID, string DocumentDate = "", string DocumentDateFormat = "");
            [DispId(190)]
            void GetContractReferencedDocument(ref string IssuerAssignedID, [Optional, DefaultParameterValue("")] ref string DocumentDate, [Optional, DefaultParameterValue("")] ref string DocumentDateFormat);
            /// <summary>
            /// ProjectID is required in both directions, and ProjectName defaults to empty on read
            /// and on write.
            /// </summary>
            [DispId(191)]
            void GetSpecifiedProcuringProject(ref string ProjectID, [Optional, DefaultParameterValue("")] ref string ProjectName);
            [DispId(192)]
            void AddSpecifiedProcuringProject(string ProjectID, string ProjectName = "");
            [DispId(193)]
            void AddReceivableSpecifiedTradeAccountingAccount(string ID, string TypeCode = "");
            /// <summary>
            /// The seller and buyer assigned-ID adders at DispIds 194 and 195 have the same shape:
            /// the ID is required, and the date and date format default to empty.
            /// </summary>
            [DispId(194)]
            void AddSellerAssignedID(string SellerAssignedID, string DocumentDate = "", string DocumentDateFormat = "");
            [DispId(195)]
            void AddBuyerAssignedID(string BuyerAssignedID, string DocumentDate = "", string DocumentDateFormat = "");
            /// <summary>
            /// IssuerAssignedID, DocumentDate and DocumentDateFormat are required. DocumentID and
            /// LineID default to empty.
            /// </summary>
            [DispId(196)]
            void AddBuyerOrderReferencedDocument(string IssuerAssignedID, string DocumentDate, string DocumentDateFormat, string DocumentID = "", string LineID = "");

            /// <summary>
            /// All five party tax adders (DispIds 197–201) take the number first and the type
            /// second, with no defaults.
            /// </summary>
            [DispId(197)]
            void AddInvoiceeTradePartyTAX(string TAXNumber, string TAXType);
            [DispId(198)]
            void AddShipToTradePartyTAX(string TAXNumber, string TAXType);
            [DispId(199)]
            void AddShipFromTradePartyTAX(string TAXNumber, string TAXType);
            [DispId(200)]
            void AddBuyerTAX(string TAXNumber, string TAXType);
            [DispId(201)]
            void AddSellerTAX(string TAXNumber, string TAXType);

            /// <summary>
            /// The write form returns a bool result, while the read form returns the bytes directly
            /// and has no separate success value.
            /// </summary>
            [DispId(213)]
            bool WriteAllBytes(string path, Byte[] bytes);
            [DispId(214)]
            byte[] ReadAllBytes(string path);
            /// <summary>
            /// Takes a path and returns a string. ExtractXML does not take a licence key argument,
            /// unlike the PDF extraction members further down.
            /// </summary>
            [DispId(215)]
            string ExtractXML(string InvoicePath);
            [DispId(216)]
            int InvoiceReferencedDocuments();
            /// <summary>
            /// Index, InvoiceReferencedDocument and InvoiceReferencedDocumentDate are required. The
            /// date format and TypeCode slots are optional. InvoiceReferencedDocuments at DispId
            /// 216 gives the count for looping Index.
            /// </summary>
            [DispId(217)]
            void GetInvoiceReferencedDocument(int Index, ref string InvoiceReferencedDocument,
            ref string InvoiceReferencedDocumentDate,
           [Optional, DefaultParameterValue("")] ref string InvoiceReferencedDocumentDateFormat,
            [Optional, DefaultParameterValue("")] ref string TypeCode);
            /// <summary>
            /// The conversion helpers at DispIds 218–224 map between enum values of iXML and
            /// strings in both directions.
            /// </summary>
            [DispId(218)]
            string GetElectronicAddressSchemeNameFromValue(string value);
            [DispId(220)]
            iXML.GlobalIDSchemas GlobalIDFromString(string s);
            [DispId(221)]
            string GlobalID2String(iXML.GlobalIDSchemas c);
            [DispId(222)]
            iXML.ElectronicAddressSchemes ElectronicAddressSchemeFromString(string s);
            [DispId(223)]
            string TaxExemptionReasonCodeStr(iXML.TaxExemptionReasonCodes WhichCode);
            [DispId(224)]
            string ElectronicAddressSchemeToString(iXML.ElectronicAddressSchemes eas);

            /// <summary>
            /// Document notes by index can be read and replaced as iXML.DocumentNote objects under
            /// DispId 225, or read as loose strings through getDocumentNote at DispId 226.
            /// </summary>
            [DispId(225)]
            iXML.DocumentNote get_Invoice_Document_Note(int Index);
            [DispId(225)]
            void set_Invoice_Document_Note(int Index, iXML.DocumentNote value);

            /// <summary>
            /// Content is required. ContentCode and SubjectCode are optional ref slots, in that
            /// order.
            /// </summary>
            [DispId(226)]
            void getDocumentNote(int Index, ref string Content, [Optional, DefaultParameterValue("")] ref string ContentCode, [Optional, DefaultParameterValue("")] ref string SubjectCode);
            /// <summary>
            /// Exchanges the nested InvoiceTradeItems.InvoiceTradeItem type rather than an iXML
            /// type. The getter and setter share DispId 228.
            /// </summary>
            [DispId(228)]
            InvoiceTradeItems.InvoiceTradeItem get_Invoice_TradeItem(int Index);
            [DispId(228)]
            void set_Invoice_TradeItem(int Index, InvoiceTradeItems.InvoiceTradeItem value);
            [DispId(230)]
            int info();
            /// <summary>
            /// All eighteen ref slots are optional, so a caller can ask for any prefix of them.
            /// SetPayeeTradeParty at DispId 232 takes the same eighteen names in the same order,
            /// but by value and all required.
            /// </summary>
            [DispId(231)]
            void GetPayeeTradeParty([Optional, DefaultParameterValue("")] ref string ID, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDScheme, [Optional, DefaultParameterValue("")] ref string CompanyName, [Optional, DefaultParameterValue("")] ref string RoleCode, [Optional, DefaultParameterValue("")] ref string VAT, [Optional, DefaultParameterValue("")] ref string PersonName, [Optional, DefaultParameterValue("")] ref string DepartmentName, [Optional, DefaultParameterValue("")] ref string PhoneNumber, [Optional, DefaultParameterValue("")] ref string FAXNumber, [Optional, DefaultParameterValue("")] ref string email, [Optional, DefaultParameterValue("")] ref string Street1, [Optional, DefaultParameterValue("")] ref string Street2, [Optional, DefaultParameterValue("")] ref string Street3, [Optional, DefaultParameterValue("")] ref string PostCode, [Optional, DefaultParameterValue("")] ref string City, [Optional, DefaultParameterValue("")] ref string Country, [Optional, DefaultParameterValue("")] ref string CountrySubDivisionName);

            [DispId(232)]
            void SetPayeeTradeParty(string ID, string GlobalID, string GlobalIDScheme, string CompanyName, string RoleCode, string VAT, string PersonName, string DepartmentName, string PhoneNumber, string FAXNumber, string email, string Street1, string Street2, string Street3, string PostCode, string City, string Country, string CountrySubDivisionName);
            /// <summary>
            /// Per-line buyer and seller IDs keyed by ItemNo (DispIds 233 and 234). They sit beside
            /// the PositionID-keyed pairs at DispIds 68 and 69 and the Index-keyed pairs at DispIds
            /// 21 and 22.
            /// </summary>
            [DispId(233)]
            string get_ItemBuyerID(int ItemNo);
            [DispId(233)]
            void set_ItemBuyerID(int ItemNo, string value);
            [DispId(234)]
            string get_ItemSellerID(int ItemNo);
            [DispId(234)]
            void set_ItemSellerID(int ItemNo, string value);
            /// <summary>
            /// The three CSV readers at DispIds 235, 236 and 239 each take a separator string
            /// defaulting to "," and return a single string.
            /// </summary>
            [DispId(235)]
            string ReadTotalsCSV(string Seperator_Char = ",");
            [DispId(236)]
            string ReadTradeItemCSV(string Seperator_Char = ",");
            [DispId(237)]
            string AssemblyVersion();
            /// <summary>
            /// The number is passed by reference, so the callee may change the caller's string in
            /// place. No result is returned.
            /// </summary>
            [DispId(238)]
            void Check18Digits(ref string inputnumber);
            [DispId(239)]
            string ReadTradeAllowanceChargesCSV(string Seperator_Char = ",");

            /// <summary>
            /// The five paths are optional ref slots, so the callee may write back into the
            /// caller's variables. DoOverWriteFiles defaults to false and the separator to ",".
            /// </summary>
            [DispId(240)]
            bool CreateCSV([Optional, DefaultParameterValue("")] ref string SellerPath, [Optional, DefaultParameterValue("")] ref string BuyerPath, [Optional, DefaultParameterValue("")] ref string ItemsPath, [Optional, DefaultParameterValue("")] ref string TotalsPath, [Optional, DefaultParameterValue("")] ref string AllowancesPath, bool DoOverWriteFiles = false, string Seperator_Char = ",");
            /// <summary>
            /// The separator here is named SeperatorChar, with no underscore, while CreateCSV uses
            /// Seperator_Char. Named-argument callers must use each method's exact spelling.
            /// ImportCharacterSet, deliverto and deliverfrom default to empty strings.
            /// </summary>
            [DispId(241)]
            bool ImportCSV([Optional, DefaultParameterValue("")] ref string SellerPath, [Optional, DefaultParameterValue("")] ref string BuyerPath, [Optional, DefaultParameterValue("")] ref string ItemsPath, [Optional, DefaultParameterValue("")] ref string TotalsPath, [Optional, DefaultParameterValue("")] ref string AllowancesPath, string SeperatorChar = ",", string ImportCharacterSet = "", string deliverto = "", string deliverfrom = "");
            [DispId(245)]
            void AddFile2Attach(string FilePath);

            [DispId(247)]
            void DoStartupWork();
            /// <summary>
            /// get_Licensed makes LicenseKey optional with an empty default, while is_Licensed at
            /// DispId 250 requires it.
            /// </summary>
            [DispId(249)]
            bool get_Licensed(string LicenseKey = "");
            [DispId(250)]
            bool is_Licensed(string LicenseKey);
            /// <summary>
            /// Same signature as ISerializable.GetObjectData. The one public implementation
            /// therefore serves both the .NET serialization interface listed on the class and this
            /// COM entry at DispId 251.
            /// </summary>
            [DispId(251)]
            void GetObjectData(SerializationInfo Info, StreamingContext Context);
            /// <summary>
            /// The four creation members at DispIds 252–255 share an identical seven-string
            /// parameter list with the same defaults. They differ only in return type: void,
            /// object, bool and iXML.ZUGFeRD.
            /// </summary>
            [DispId(252)]
            void Create_Invoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "");
            [DispId(253)]
            object CreateInvoiceObject(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "");
            [DispId(254)]
            bool CreateNewInvoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "");
            [DispId(255)]
            iXML.ZUGFeRD CreateInvoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "");
            [DispId(256)]
            void Add_Invoice_Document_Note(string Content, string SubjectCode);

            /// <summary>
            /// Product characteristics are addressed by ProductIndex plus CharacteristicsIndex. The
            /// add form at DispId 259 returns an int, and only Description and Value are required
            /// there.
            /// </summary>
            [DispId(257)]
            int get_ApplicableProductCharacteristicsCount(int ProductIndex);
            [DispId(258)]
            void getApplicableProductCharacteristics(int ProductIndex, int CharacteristicsIndex, ref string Description, ref string Value, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string ValueMeasure, [Optional, DefaultParameterValue("")] ref string ValueMeasureUnitCode);
            [DispId(259)]
            int addApplicableProductCharacteristics(int ProductIndex, string Description, string Value, string TypeCode = "", string ValueMeasure = "", string ValueMeasureUnitCode = "");

            [DispId(260)]
            void SetIncludedNote(string Content, string SubjectCode = "", string ContentCode = "");

            /// <summary>
            /// Level defaults to -1 when omitted.
            /// </summary>
            [DispId(263)]
            void EnableXmlSerializationCompileSwitch(int Level = -1);
            [DispId(264)]
            void UnloadEverything();
            [DispId(265)]
            bool Save_XMLDoc(string XMLPath, string LicenseKey);
            /// <summary>
            /// The standard is a ref enum marked Optional with a default of
            /// iXML.ZUGFeRDVersion.xInvoice, so COM callers can omit it and the callee may still
            /// write a different value back. LicenseKey uses the attribute form because a ref
            /// parameter follows it.
            /// </summary>
            [DispId(266)]
            bool SaveXML(string XMLPath,
            [Optional, DefaultParameterValue("")] string LicenseKey,
            [Optional, DefaultParameterValue(iXML.ZUGFeRDVersion.xInvoice)] ref iXML.ZUGFeRDVersion ZUGFeRDInvoiceStandard);
            /// <summary>
            /// Returns an XmlDocument, while FillZUGFeRD_Structure at DispId 270 takes the same
            /// kind of path and key but returns only a bool.
            /// </summary>
            [DispId(267)]
            XmlDocument LoadXML(string XMLPath, string LicenseKey = "");
            [DispId(268)]
            string ReplaceUmlautsWithAscii(string input);

            [DispId(269)]
            iXML.ZUGFeRD get_ZUGFeRDStructure(string InputFile);

            [DispId(270)]
            bool FillZUGFeRD_Structure(string XMLPath, string Licensekey = "");
            /// <summary>
            /// The two date converters at DispIds 271 and 272 each take one string and return one
            /// string.
            /// </summary>
            [DispId(271)]
            string convertUBLdateToCII(string UBLDate);
            [DispId(272)]
            string convertFormsdateToCII(string FormDate);
            [DispId(275)]
            int AdditionalReferencedFileCount();
            /// <summary>
            /// Returns the file bytes and fills the descriptive fields through ref slots. The first
            /// four refs are required and the last five optional. AdditionalReferencedFileCount at
            /// DispId 275 bounds Index.
            /// </summary>
            [DispId(276)]
            byte[] GetAdditionalReferencedFile(int Index, ref string ID, ref string FileName, ref string MimeType,
			   ref string IssuerAssignedID,
			   [Optional, DefaultParameterValue("")] ref string LineID,
			   [Optional, DefaultParameterValue("")] ref string TypeCode,
			   [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode,
			   [Optional, DefaultParameterValue("")] ref string Document_Date,
			   [Optional, DefaultParameterValue("")] ref string Name);
            /// <summary>
            /// Same pattern keyed by LineIndex: the bytes are returned, four ref slots are
            /// required, and four are optional. There is no Name slot here.
            /// </summary>
            [DispId(277)]
            byte[] GetLineItemReferencedDocument(int LineIndex, ref string URIID,
              ref string FileName,
              ref string MimeType,
              ref string IssuerAssignedID,
              [Optional, DefaultParameterValue("")] ref string LineID,
              [Optional, DefaultParameterValue("")] ref string TypeCode,
              [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode,
              [Optional, DefaultParameterValue("")] ref string Document_Date);
            /// <summary>
            /// XMLData is a ref XmlElement with a default of null, so COM callers can omit it and
            /// the callee may hand back an element. Licensekey keeps an ordinary C# default because
            /// it is passed by value.
            /// </summary>
            [DispId(278)]
            byte[] SignXML(string XMLPath,
            string CertHash,
            [Optional, DefaultParameterValue(null)] ref XmlElement XMLData,
            string Licensekey = "");

            /// <summary>
            /// Works from an input path to an output path, with DoOverWrite defaulting to false.
            /// SignXML at DispId 278 returns bytes and takes a single path.
            /// </summary>
            [DispId(279)]
            bool Sign_XML(string XMLInputPath, string XMLOutPutPath, string CertHash, bool DoOverWrite = false, string LicenseKey = "");
            /// <summary>
            /// Integer-typed form of Add_ReferencedFile at DispId 288, with all twelve arguments
            /// required. The DispId 288 form takes an iXML.WhichReferencedFile enum and a long
            /// position, and defaults the last five strings.
            /// </summary>
            [DispId(281)]
            bool Add_ReferencedFileVBA(int ReferencedFileType,
            int PositionNO,
            string FilePath,
            string IssuerAssignedID,
            string URIID,
            string LineID,
            string TypeCode,
            string Name,
            string ReferenceTypeCode,
            string IssueDateTime,
            string Document_DateFormat,
            string MimeType);
            /// <summary>
            /// PositionNO, IssuerAssignedID and TypeCode are required. The date and its format
            /// default to empty. The read form at DispId 283 returns the same fields through ref
            /// slots in the same order.
            /// </summary>
            [DispId(282)]
            bool Add_SpecifiedLineTradeSettlement_InvoiceReferencedDocument(int PositionNO,
           string IssuerAssignedID,
            string TypeCode,
            string IssueDateTime = "",
           string Document_DateFormat = "");
            [DispId(283)]
            void get_SpecifiedLineTradeSettlement_InvoiceReferencedDocument(int PositionNO,
            ref string IssuerAssignedID,
            ref string TypeCode,
            [Optional, DefaultParameterValue("")] ref string IssueDateTime,
            [Optional, DefaultParameterValue("")] ref string Document_DateFormat);
            /// <summary>
            /// Keyed by PositionNO and an int ID. TypeCode is required, and IssuerAssignedID and
            /// ReferenceTypeCode are optional ref slots.
            /// </summary>
            [DispId(284)]
            void get_SpecifiedLineTradeSettlement_AdditionalReferencedDocument(int PositionNO,
                  int ID,
                        ref string TypeCode,
                        [Optional, DefaultParameterValue("")] ref string IssuerAssignedID,
                        [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode);
            /// <summary>
            /// Reads one accounting account of a line by PositionNO and ItemNo. The add form at
            /// DispId 286 takes only the position, the ID and an optional TypeCode.
            /// </summary>
            [DispId(285)]
            void Get_SpecifiedLineTradeSettlement_ReceivableSpecifiedTradeAccountingAccount(int PositionNO,
               int ItemNo,
               ref string ID,
               [Optional, DefaultParameterValue("")] ref string TypeCode);
            [DispId(286)]
            bool Add_SpecifiedLineTradeSettlement_ReceivableSpecifiedTradeAccountingAccount(int PositionNO,
           string ID,
           string TypeCode = "");
            [DispId(287)]
            bool Add_SpecifiedLineTradeSettlement_AdditionalReferencedDocument(int PositionNO,
            string TypeCode,
            string IssuerAssignedID = "",
            string ReferenceTypeCode = "");
            [DispId(288)]
            bool Add_ReferencedFile(iXML.WhichReferencedFile ReferencedFileType,
          long PositionNO,
          string FilePath,
          string IssuerAssignedID,
          string URIID,
          string LineID,
          string TypeCode,
          string Name = "",
          string ReferenceTypeCode = "",
          string IssueDateTime = "",
          string Document_DateFormat = "",
          string MimeType = "");
            /// <summary>
            /// TypeCode defaults to "916" here and in Add_AdditionalReferencedDocument at DispId
            /// 295. FilePath, IssuerAssignedID and URIID are the only required arguments.
            /// </summary>
            [DispId(289)]
            bool Add_AdditionalReferencedFile(string FilePath,
           string IssuerAssignedID,
           string URIID,
           string TypeCode = "916",
           string Name = "",
           string ReferenceTypeCode = "",
           string IssueDateTime = "",
           string Document_DateFormat = "",
           string MimeType = "");
            /// <summary>
            /// Integer form of Add_ReferencedDocument at DispId 292, with all six arguments
            /// required. The enum form takes iXML.WhichReferencedDocument and a long position and
            /// defaults the two date strings.
            /// </summary>
            [DispId(290)]
            bool Add_ReferencedDocumentVBA(int Doctype,
            int PositionNo,
            string IssuerAssignedID,
            string ReferencedLineID,
            string IssueDateTime,
            string Document_DateFormat);
            /// <summary>
            /// Doctype and PositionNo select the document. The two IDs are required ref slots, and
            /// the date and its format are optional.
            /// </summary>
            [DispId(291)]
            void Read_ReferencedDocument(iXML.WhichReferencedDocument Doctype, long PositionNo,
            ref string IssuerAssignedID,
            ref string ReferencedLineID,
            [Optional, DefaultParameterValue("")] ref string IssueDateTime,
            [Optional, DefaultParameterValue("")] ref string Document_DateFormat);
            [DispId(292)]
            bool Add_ReferencedDocument(iXML.WhichReferencedDocument Doctype, long PositionNo,
            string IssuerAssignedID,
            string ReferencedLineID,
           string IssueDateTime = "",
            string Document_DateFormat = "");
            [DispId(293)]
            int AdditionalReferencedDocumentCount();
            /// <summary>
            /// Index, IssuerAssignedID and URIID are required. The eight trailing ref slots are
            /// optional, and the list includes both MimeCode and MimeType as separate slots.
            /// </summary>
            [DispId(294)]
            void ReadAdditionalReferencedDocument(int Index, ref string IssuerAssignedID, ref string URIID,
          [Optional, DefaultParameterValue("")] ref string TypeCode,
          [Optional, DefaultParameterValue("")] ref string Name,
          [Optional, DefaultParameterValue("")] ref string MimeCode,
          [Optional, DefaultParameterValue("")] ref string FileName,
          [Optional, DefaultParameterValue("")] ref string IssueDateTime,
          [Optional, DefaultParameterValue("")] ref string Document_DateFormat,
          [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode,
          [Optional, DefaultParameterValue("")] ref string MimeType);
            [DispId(295)]
            void Add_AdditionalReferencedDocument(
           string IssuerAssignedID,
           string URIID,
            string TypeCode = "916",
           string Name = "",
           string MimeCode = "",
           string FileName = "",
           string IssueDateTime = "",
           string Document_DateFormat = "",
           string ReferenceTypeCode = "",
           string MimeType = "");
            /// <summary>
            /// The date format defaults to "102" here, while AddAdditionalReferencedDocument at
            /// DispId 297 defaults it to empty.
            /// </summary>
            [DispId(296)]
            void AddInvoiceReferencedDocument(string IssuerAssignedID,
          string ReferenceTypeCode,
          string IssueDateTime = "",
          string Document_DateFormat = "102");
            [DispId(297)]
            void AddAdditionalReferencedDocument(
           string ID,
           string ReferenceTypeCode,
           string IssueDateTime = "",
           string Document_DateFormat = "",
           string LineID = "");
            /// <summary>
            /// These builders (DispIds 298–302) each take an XmlDocument and an iXML.TradeItem and
            /// return an XmlElement. The elements are created for that document, so the caller is
            /// expected to append them to the same XmlDocument.
            /// </summary>
            [DispId(298)]
            XmlElement get_SpecifiedTradeProduct(
          XmlDocument xmlDoc,
          iXML.TradeItem TradeItem);
            [DispId(299)]
            XmlElement get_SpecifiedSupplyChainTradeSettlement(XmlDocument xmlDoc, iXML.TradeItem TradeItem);
            /// <summary>
            /// ItemNo defaults to -1 as an int here and as a long (-1L) in the agreement builder at
            /// DispId 301.
            /// </summary>
            [DispId(300)]
            XmlElement get_SpecifiedSupplyChainTradeDelivery(
          XmlDocument xmlDoc,
          iXML.TradeItem TradeItem,
          [Optional, DefaultParameterValue(-1)] int ItemNo);
            [DispId(301)]
            XmlElement get_SpecifiedSupplyChainTradeAgreement(
          XmlDocument xmlDoc,
          iXML.TradeItem TradeItem,
          [Optional, DefaultParameterValue(-1L)] long ItemNo);
            [DispId(302)]
            XmlElement get_AssociatedDocumentLineDocument(
            XmlDocument xmlDoc, iXML.TradeItem TradeItem);
            /// <summary>
            /// DateFormatSTR defaults to "102", the same default used by the date-bearing members
            /// above.
            /// </summary>
            [DispId(303)]
            string get_DateFormat(string DateSTR, string DateFormatSTR = "102");
            /// <summary>
            /// Returns the document ID as the result and the date and its format through optional
            /// ref slots. The receiving-advice and delivery-note getters at DispIds 308 and 309
            /// have the same shape.
            /// </summary>
            [DispId(306)]
            string getDespatchAdviceReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime,
            [Optional, DefaultParameterValue("")] ref string Format);
            [DispId(307)]
            void SetDespatchAdviceReferencedDocument(string IssuerAssignedID,
           string FormattedIssueDateTime = "",
           string Format = "");
            [DispId(308)]
            string getReceivingAdviceReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime, [Optional, DefaultParameterValue("")] ref string Format);
            [DispId(309)]
            string getDeliveryNoteReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime, [Optional, DefaultParameterValue("")] ref string Format);
            [DispId(310)]
            void SetReceivingAdviceReferencedDocument(string IssuerAssignedID,
            string FormattedIssueDateTime = "",
            string Format = "");
            /// <summary>
            /// Set/Get pairs for actual delivery date (DispIds 311 and 312) and complete date
            /// (DispIds 313 and 314). The format defaults to "102" on both sides, and on the get
            /// side through the Optional attribute.
            /// </summary>
            [DispId(311)]
            void SetActualDeliveryDate(string OccurrenceDateTime,
            string Format = "102");
            [DispId(312)]
            void GetActualDeliveryDate(ref string OccurrenceDateTime,
            [Optional, DefaultParameterValue("102")] ref string Format);
            [DispId(313)]
            void SetCompleteDate(string CompleteDateTime,
            string Format = "102");
            [DispId(314)]
            void GetCompleteDate(ref string CompleteDateTime,
            [Optional, DefaultParameterValue("102")] ref string Format);
            [DispId(315)]
            iXML.DocumentDate get_MakeDocumentDate(string DateStr);
            /// <summary>
            /// Converters between the iXML.Payment_Means and iXML.VAT_Category enums and their
            /// string codes. GetVatTypeByCategoryCode at DispId 318 goes from string back to enum.
            /// </summary>
            [DispId(316)]
            string get_PaymentMeansCode(iXML.Payment_Means PaymentMeansType);
            [DispId(317)]
            string get_VatCategoryCode(iXML.VAT_Category VatType);
            [DispId(318)]
            iXML.VAT_Category GetVatTypeByCategoryCode(string code);
            /// <summary>
            /// Only AsciiText is required. Font_Size and Line_Distance default to 0.0, the paths
            /// and font name to empty, and LetterheadOnFirstPageOnly to false.
            /// </summary>
            [DispId(319)]
            bool Ascii2PDF(string AsciiText,
            string OutputFile = "",
            string Font_name = "",
            double Font_Size = 0.0,
            double Line_Distance = 0.0,
            string LetterHeadPath = "",
            bool LetterheadOnFirstPageOnly = false);
            /// <summary>
            /// Returns an iXML.PDFAttachment array for one PDF path. The owner password and licence
            /// key default to empty.
            /// </summary>
            [DispId(320)]
            iXML.PDFAttachment[] get_PDFAttachments(string InputPDFPath,
            string OwnwerPass = "",
            string Licensekey = "");

            [DispId(321)]
            string get_PDFMetaData_STR(string InputPDF,
            string Licensekey = "");
            /// <summary>
            /// Version, level and file name are required ref slots. Licensekey uses the attribute
            /// form because optional ref slots follow it.
            /// </summary>
            [DispId(322)]
            bool PDFAMetaProperties(string InputPDF, ref string ZUGFeRD_Version, ref string ZUGFeRD_Level, ref string ZUGFeRD_FileName,
            [Optional, DefaultParameterValue("")] string Licensekey, [Optional, DefaultParameterValue("")] ref string ZUGFeRD_DocumentType, [Optional, DefaultParameterValue("")] ref string XMLMetaDataSTR);
            [DispId(323)]
            XmlDocument get_PDFMetaData_XML(string InputPDF, string Licensekey = "");
            /// <summary>
            /// Returns the attachment type from the SelravioPDF.NET library directly.
            /// ForceLiveCycleMode defaults to false.
            /// </summary>
            [DispId(324)]
            SelravioPDF.NET.PDF.File_Attachment[] FileAttachments(string InputPDF,
            string OwnwerPass = "",
            bool ForceLiveCycleMode = false,
            string Licensekey = "");

            [DispId(325)]
            bool ExportZUGFeRDXML2Disk(string InputPDFPath, string OutputXMLPath,
            string Licensekey = "",
            bool DoOverwrite = false);
            /// <summary>
            /// DataLenght is an optional ref int starting at 0, so a caller can receive a length
            /// alongside the returned byte array.
            /// </summary>
            [DispId(327)]
            byte[] GetZUGFeRD_XMLfromPDF(string InputPDF,
            [Optional, DefaultParameterValue("")] string Licensekey,
            [Optional, DefaultParameterValue(0)] ref int DataLenght);
            /// <summary>
            /// Licensekey is required here, unlike most PDF members, and ConverDecimalDot2Comma
            /// defaults to false.
            /// </summary>
            [DispId(328)]
            bool ConvertPDF2PDFA(string InputPDF,
            string OutputPDF,
            string Licensekey,
            bool ConverDecimalDot2Comma = false);
            /// <summary>
            /// All five arguments are required, including DoOverWrite and Licensekey. The
            /// attachments are passed as a string array of paths.
            /// </summary>
            [DispId(329)]
            bool AddAttachments2PDF(string InputPDF, string[] AttachmentFileList, string OutPutPDF, bool DoOverWrite, string Licensekey);
            /// <summary>
            /// The stream-based extractors at DispIds 330 and 333 take an input Stream plus an
            /// optional key. One returns bytes and the other returns a Stream.
            /// </summary>
            [DispId(330)]
            byte[] GetZUGFeRD_XMLfromPDFStream(Stream InputPDFStream, string Licensekey = "");
            [DispId(331)]
            MemoryStream GetFileAsMemoryStream(ref string FileName);
            /// <summary>
            /// The stream is passed by reference, so the callee may replace the caller's Stream
            /// reference.
            /// </summary>
            [DispId(332)]
            byte[] GetStreamAsByteArray(ref Stream InputStream);
            [DispId(333)]
            Stream GetZUGFeRD_XMLStreamfromPDFStream(Stream InputPDFStream, string Licensekey = "");
            /// <summary>
            /// PDFOutputStream is a ref Stream, so the callee may assign the result stream to the
            /// caller's variable. The five text arguments after it default to empty.
            /// </summary>
            [DispId(334)]
            bool MergeXMLStreamIntoPDFStream(Stream XMLData, Stream PDFInputStream, ref Stream PDFOutputStream, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "");
            /// <summary>
            /// This property has only a getter, so callers cannot set the folder through this
            /// interface.
            /// </summary>
            [DispId(335)]
            string TempFolder { get; }
            /// <summary>
            /// The three merge members at DispIds 336–338 share the same argument order. The
            /// Wait4PDF variant inserts waitTimeInMilliseconds (default 0) after DoOverWrite, which
            /// shifts AdditionalFile and every later positional argument by one.
            /// </summary>
            [DispId(336)]
            bool MergeXMLIntoTargetPDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "");
            [DispId(337)]
            bool MergeXMLIntoPDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "");
            [DispId(338)]
            bool MergeXMLIntoPDFWait4PDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, int waitTimeInMilliseconds = 0, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "");
            [DispId(339)]
            bool WaitForFile(string filePath, int waitTimeInMilliseconds);
            /// <summary>
            /// PrinterName and PrintTitle are optional ref slots. AutoRotate and AutoScaling
            /// default to true, and StartPage and EndPage default to -1.
            /// </summary>
            [DispId(340)]
            bool PrintPDFDocument(string FileName, string LicenseKey,
            [Optional, DefaultParameterValue("")] ref string PrinterName,
            [Optional, DefaultParameterValue(true)] bool AutoRotate,
            [Optional, DefaultParameterValue(true)] bool AutoScaling,
            [Optional, DefaultParameterValue("")] ref string PrintTitle,
            string Password = "",
            int StartPage = -1,
            int EndPage = -1);
            /// <summary>
            /// DocxTemplatePath is an optional ref slot. DoOverWrite defaults to true here, while
            /// the merge members default it to false.
            /// </summary>
            [DispId(342)]
            bool CreateDocFromXML(string XMLPath,
            string OutputDocPath,
            [Optional, DefaultParameterValue("")] ref string DocxTemplatePath,
            string Licensekey = "",
            bool DoOverWrite = true,
            string AdditionalAttachment = "",
            bool ConverDecimalDot2Comma = false);
            /// <summary>
            /// Output_PDF_Path is an optional ref slot, so a caller can omit it and the callee may
            /// write a path back.
            /// </summary>
            [DispId(343)]
            bool ConvertDOCX2PDF(string Input_DOCX_Path,
            [Optional, DefaultParameterValue("")] ref string Output_PDF_Path,
            bool DoOverWrite = true,
            string Licensekey = "",
            bool ConverDecimalDot2Comma = false);
            [DispId(344)]
            byte[] ChangePDF_hashFingerPrint(byte[] InputBytes,
            string PDFPassword = "",
            string Licensekey = "");
            /// <summary>
            /// Only InputPDFPath and Licensekey are required. Every other argument has an
            /// attribute-form default: numeric placement values 0.0, SignPage 1, signatureLength
            /// 30000, and the bools as listed. LastErrorSTR, CertificateEmailAddress and Usedx509
            /// are ref slots, so the callee can hand back text and the certificate object. Usedx509
            /// defaults to null.
            /// </summary>
            [DispId(345)]
            bool SignPDF(string InputPDFPath,
            string Licensekey,
            [Optional, DefaultParameterValue("")] string CertificateSerialNumber,
            [Optional, DefaultParameterValue(2)] int SignatureHashtype,
            [Optional, DefaultParameterValue("I have seen this document")] string SignReason,
            [Optional, DefaultParameterValue("")] string SignContact,
            [Optional, DefaultParameterValue("")] string SignLocation,
            [Optional, DefaultParameterValue("")] string OutputPDFPath,
            [Optional, DefaultParameterValue("")] string SignatureImagePath,
            [Optional, DefaultParameterValue(0.0)] double SignatureLeft,
            [Optional, DefaultParameterValue(0.0)] double SignatureTop,
            [Optional, DefaultParameterValue(0.0)] double SignatureWidth,
            [Optional, DefaultParameterValue(0.0)] double SignatureHeight,
            [Optional, DefaultParameterValue(1)] int SignPage,
            [Optional, DefaultParameterValue("")] string InputPDFPassword,
            [Optional, DefaultParameterValue(true)] bool DoOverWrite,
            [Optional, DefaultParameterValue("")] string TSAURL,
            [Optional, DefaultParameterValue(30000)] int signatureLength,
            [Optional, DefaultParameterValue(false)] bool SizeIsPercent,
            [Optional, DefaultParameterValue(false)] bool ForceSettingsGUI,
            [Optional, DefaultParameterValue(false)] bool StopIfCertNotFound,
            [Optional, DefaultParameterValue("")] ref string LastErrorSTR,
            [Optional, DefaultParameterValue(false)] bool DoCAdES,
            [Optional, DefaultParameterValue(false)] bool IncludeCRL,
            [Optional, DefaultParameterValue("")] string PIN,
            [Optional, DefaultParameterValue("")] ref string CertificateEmailAddress,
            [Optional, DefaultParameterValue("")] string RenderText,
            [Optional, DefaultParameterValue(false)] bool RenderOnImage,
             [Optional, DefaultParameterValue(true)] bool StichOnTopOfEachOther,
             [Optional, DefaultParameterValue(null)] ref X509Certificate2 Usedx509);


            /// <summary>
            /// LoadPDF2Mem, CloseAll and the attachment members at DispIds 348–351 take a bare
            /// Index with no path. They rely on whatever PDF state the object holds.
            /// </summary>
            [DispId(346)]
            bool LoadPDF2Mem(string PDFFilePath, string OwnwerPass = "", string LicenseKey = "");
            [DispId(347)]
            void CloseAll();
            /// <summary>
            /// All three arguments default to empty, so the count can be requested without naming a
            /// file.
            /// </summary>
            [DispId(348)]
            int get_AttachmentCount(string InputPDF = "", string OwnwerPass = "", string LicenseKey = "");
            [DispId(349)]
            byte[] get_AttachmentBytes(int Index);
            [DispId(350)]
            string get_AttachmentName(int Index);
            /// <summary>
            /// DoOverWrite defaults to false. An omitted flag passes false when TargetPath already
            /// exists.
            /// </summary>
            [DispId(351)]
            bool SaveAttachment(string TargetPath, int Index, bool DoOverWrite = false);
            /// <summary>
            /// schemaNamespace defaults to null, not an empty string. GetXSDValidationErrors at
            /// DispId 353 returns a list of strings and takes no arguments.
            /// </summary>
            [DispId(352)]
            bool ValidateXmlAgainstXsd(string xmlPath, string xsdPath, string schemaNamespace = null);
            [DispId(353)]
            List<string> GetXSDValidationErrors();
            /// <summary>
            /// Same signature as IDisposable.Dispose. The one public implementation serves both the
            /// .NET interface listed on the class and this COM entry at DispId 354.
            /// </summary>
            [DispId(354)]
            void Dispose();
        }
    }
}
