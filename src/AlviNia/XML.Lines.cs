/*
 * Gives access to the invoice's line items by their zero-based position in the trade item list,
 * and turns lines into and out of CII ram:IncludedSupplyChainTradeLineItem elements. Most
 * accessors go through LineItem. A bad index gives null, 0, "" or -1 with the reason in LastError,
 * and the null-conditional setters then change nothing. Entries in a line's lists (notes,
 * allowances and charges, taxes, characteristics, documents, accounts) are read with GetFrom and
 * added with AddTo, which returns the new entry's index. WriteLines builds each line from five
 * LinePart elements in a fixed order, and ReadLines reads the same paths back into new
 * InvoiceTradeItem objects.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;

namespace AlviNia;

public partial class XML
{
    /// <summary>
    /// The argument is the line's zero-based position in the list, as AddProduct_Comfort returns
    /// it, not its LineID.
    /// </summary>
    public iXML.TradeItem get_SingleTradeItem(int Trade_Item_ID) => LineItem(Trade_Item_ID);

    /// <summary>
    /// Returns 0 both for a line without allowances or charges and for a missing line.
    /// </summary>
    public int get_Trade_ItemAllowanceChargeCount(int TradeItem) => LineItem(TradeItem)?.Settlement.AllowanceCharges.Count ?? 0;

    /// <summary>
    /// Returns an array copy, so changing the array does not change the line. Returns null when
    /// there is no such line.
    /// </summary>
    public iXML.AppliedTradeAllowanceCharge[] get_Trade_ItemAllowanceCharges(int TradeItem) => LineItem(TradeItem)?.Settlement.AllowanceCharges.ToArray();

    /// <summary>
    /// Returns the stored line object itself, so changes to its parts reach the invoice.
    /// </summary>
    public iXML.TradeItem get_Trade_Item(int Index) => LineItem(Index);

    public void set_Trade_Item(int Index, iXML.TradeItem value)
    {
        // Replaces the whole line object, but only where a line already exists; this cannot append
        // a new line.
        if (LineItem(Index) != null) Invoice.TradeItems[Index] = value;
    }

    public iXML.TradeAgreement get_Trade_ItemTradeAgreement(int Index) => LineItem(Index)?.Agreement;

    /// <summary>
    /// Without the line, the null-conditional assignment does nothing, and LineItem has already set
    /// LastError.
    /// </summary>
    public void set_Trade_ItemTradeAgreement(int Index, iXML.TradeAgreement value) => LineItem(Index)?.Agreement = value;

    /// <summary>
    /// The ID is stored as given. get_SpecifiedTradeProduct writes ram:OriginTradeCountry only when
    /// it is not empty.
    /// </summary>
    public void WriteLineItemOriginTradeCountry(int Index, string ID) => LineItem(Index)?.Product.OriginCountry = ID;

    /// <summary>
    /// Appends a classification to the product. In the XML, listVersionID is written only when it
    /// is not empty and a ClassCode element was made.
    /// </summary>
    public void addDesignatedProductClassification(int Index, string ClassCode, string listID, string listVersionID, string ClassName = "") => AddTo(Index, t => t.Product.Classifications, new() { ClassCode = ClassCode, ListID = listID, ListVersionID = listVersionID, ClassName = ClassName });

    public string get_Trade_ItemTradeDescription(int Index) => LineItem(Index)?.Product.Description ?? "";

    /// <summary>
    /// Like the other setters here, this changes the product object the line holds now; a product
    /// replaced later through set_Trade_ItemTradeProduct starts from its own values.
    /// </summary>
    public void set_Trade_ItemTradeDescription(int Index, string value) => LineItem(Index)?.Product.Description = value;

    public string get_Trade_ItemTradeSellerAssignedID(int Index) => LineItem(Index)?.Product.SellerAssignedID ?? "";

    public void set_Trade_ItemTradeSellerAssignedID(int Index, string value) => LineItem(Index)?.Product.SellerAssignedID = value;

    public string get_Trade_ItemTradeBuyerAssignedID(int Index) => LineItem(Index)?.Product.BuyerAssignedID ?? "";

    public void set_Trade_ItemTradeBuyerAssignedID(int Index, string value) => LineItem(Index)?.Product.BuyerAssignedID = value;

    public string get_Trade_ItemTradeProductName(int Index) => LineItem(Index)?.Product.Name ?? "";

    public void set_Trade_ItemTradeProductName(int Index, string value) => LineItem(Index)?.Product.Name = value;

    /// <summary>
    /// Returns the line's delivery object itself, not a copy, so its ship-to party and dates can be
    /// edited in place.
    /// </summary>
    public iXML.TradeDelivery get_Trade_ItemTradeDelivery(int Index) => LineItem(Index)?.Delivery;

    public void set_Trade_ItemTradeDelivery(int Index, iXML.TradeDelivery value) => LineItem(Index)?.Delivery = value;

    public int getItemSpecifiedTradeAllowanceChargeCount(int ItemIndex) => get_Trade_ItemAllowanceChargeCount(ItemIndex);

    /// <summary>
    /// Copies the entry's fields into the ref arguments. A missing line or entry gives the values
    /// of a new blank entry; the only sign of the failure is LastError.
    /// </summary>
    public void getItemSpecifiedTradeAllowanceCharge(int ItemIndex, int ChargeIndex, ref bool isCharge, [Optional, DefaultParameterValue("")] ref string CalculationPercent, [Optional, DefaultParameterValue("")] ref string BasisAmount, [Optional, DefaultParameterValue("")] ref string ActualAmount, [Optional, DefaultParameterValue("")] ref string ReasonCode, [Optional, DefaultParameterValue("")] ref string Reason)
    {
        iXML.AppliedTradeAllowanceCharge a = get_Trade_ItemAllowance(ItemIndex, ChargeIndex) ?? new();
        (isCharge, CalculationPercent, BasisAmount, ActualAmount, ReasonCode, Reason) = (a.ChargeIndicator, a.CalculationPercent, a.BasisAmount, a.ActualAmount, a.ReasonCode, a.Reason);
    }

    /// <summary>
    /// The entry is stored as a TradeAllowanceCharge in the line's list of
    /// AppliedTradeAllowanceCharge. Returns its index on the line, or -1 without the line.
    /// </summary>
    public int addItemSpecifiedTradeAllowanceCharge(int ItemIndex, bool isCharge, string CalculationPercent, string BasisAmount, string ActualAmount, string ReasonCode, string Reason) => AddTo(ItemIndex, t => t.Settlement.AllowanceCharges, new iXML.TradeAllowanceCharge { ChargeIndicator = isCharge, CalculationPercent = CalculationPercent, BasisAmount = BasisAmount, ActualAmount = ActualAmount, ReasonCode = ReasonCode, Reason = Reason });

    /// <summary>
    /// Returns the settlement object itself, which holds the line's taxes, allowances and charges,
    /// billing period, total and referenced documents.
    /// </summary>
    public iXML.TradeItemSettlement get_Trade_ItemTradeSettlement(int Index) => LineItem(Index)?.Settlement;

    public void set_Trade_ItemTradeSettlement(int Index, iXML.TradeItemSettlement value) => LineItem(Index)?.Settlement = value;

    // A line without a tax gives Nothing; that is no error.
    public iXML.Trade_Tax get_Trade_ItemTradeTax(int Index) => LineItem(Index)?.Settlement.Taxes.FirstOrDefault();

    public void set_Trade_ItemTradeTax(int Index, iXML.Trade_Tax value)
    {
        // With no tax yet, value becomes the first tax; otherwise it replaces the first and any
        // further taxes stay. Without the line, taxes is null: null == 0 is false, and taxes?[0]
        // then does nothing.
        List<iXML.Trade_Tax> taxes = LineItem(Index)?.Settlement.Taxes;
        if (taxes?.Count == 0) taxes.Add(value);
        else taxes?[0] = value;
    }

    /// <summary>
    /// AllowanceIndex counts allowances and charges together, in the order they were added or read.
    /// </summary>
    public iXML.AppliedTradeAllowanceCharge get_Trade_ItemAllowance(int ItemIndex, int AllowanceIndex) => GetFrom(ItemIndex, t => t.Settlement.AllowanceCharges, AllowanceIndex, "allowance or charge");

    public void set_Trade_ItemAllowance(int ItemIndex, int AllowanceIndex, iXML.AppliedTradeAllowanceCharge value)
    {
        // Replaces an existing entry only. An index one past the end fails with LastError instead
        // of appending.
        if (get_Trade_ItemAllowance(ItemIndex, AllowanceIndex) != null) Invoice.TradeItems[ItemIndex].Settlement.AllowanceCharges[AllowanceIndex] = value;
    }

    public iXML.TradeProduct get_Trade_ItemTradeProduct(int Index) => LineItem(Index)?.Product;

    public void set_Trade_ItemTradeProduct(int Index, iXML.TradeProduct value) => LineItem(Index)?.Product = value;

    /// <summary>
    /// Reads the single referenced document kept on the line's agreement, which
    /// get_SpecifiedSupplyChainTradeAgreement writes as ram:AdditionalReferencedDocument.
    /// </summary>
    public iXML.Attachment get_Trade_ItemTradeReferencedDocument(int Index) => LineItem(Index)?.Agreement.ReferencedDocument;

    public void set_Trade_ItemTradeReferencedDocument(int Index, iXML.Attachment value) => LineItem(Index)?.Agreement.ReferencedDocument = value;

    /// <summary>
    /// Reads through Delivery, so the line's delivery object must be set; the same holds for the
    /// matching setter.
    /// </summary>
    public iXML.DeliveryNoteReferencedDocument get_Trade_ItemTradeDeliveryDocument(int Index) => LineItem(Index)?.Delivery.DeliveryNoteReferencedDocument;

    public void set_Trade_ItemTradeDeliveryDocument(int Index, iXML.DeliveryNoteReferencedDocument value) => LineItem(Index)?.Delivery.DeliveryNoteReferencedDocument = value;

    /// <summary>
    /// The billing period is one object per line; ItemWriteBillingPeriod replaces it as a whole.
    /// </summary>
    public iXML.BillingPeriod get_Trade_ItemTradeBillingPeriod(int Index) => LineItem(Index)?.Settlement.BillingPeriod;

    public void set_Trade_ItemTradeBillingPeriod(int Index, iXML.BillingPeriod value) => LineItem(Index)?.Settlement.BillingPeriod = value;

    /// <summary>
    /// Returns the note's index on the line, or -1 without the line. ContentCode and SubjectCode
    /// default to empty.
    /// </summary>
    public int Add_Trade_ItemTradeNote(int ItemIndex, string Content, string ContentCode = "", string SubjectCode = "") => AddTo(ItemIndex, t => t.Notes, new() { Content = Content, ContentCode = ContentCode, SubjectCode = SubjectCode });

    /// <summary>
    /// Returns an array copy of the notes; to change them, use set_Trade_ItemTradeNotes or
    /// set_TradeItemNoteLine.
    /// </summary>
    public iXML.TradeItemNote[] get_Trade_ItemTradeNotes(int Index) => LineItem(Index)?.Notes.ToArray();

    /// <summary>
    /// A null array clears the notes. The list is a new copy, so later changes to the array do not
    /// reach the line.
    /// </summary>
    public void set_Trade_ItemTradeNotes(int Index, iXML.TradeItemNote[] value) => LineItem(Index)?.Notes = new(value ?? []);

    /// <summary>
    /// This and the next five get_ methods forward to the get_Trade_Item accessors above and follow
    /// the same index rules.
    /// </summary>
    public iXML.TradeAgreement get_ItemTradeAgreement(int Index) => get_Trade_ItemTradeAgreement(Index);

    public iXML.TradeItemSettlement get_ItemTradeItemSettlement(int Index) => get_Trade_ItemTradeSettlement(Index);

    public iXML.TradeProduct get_TradeItemTradeProduct(int Index) => get_Trade_ItemTradeProduct(Index);

    public iXML.Attachment get_TradeItemReferencedDocument(int Index) => get_Trade_ItemTradeReferencedDocument(Index);

    public iXML.DeliveryNoteReferencedDocument get_TradeItemDeliveryDocument(int Index) => get_Trade_ItemTradeDeliveryDocument(Index);

    public iXML.BillingPeriod get_TradeItemBillingPeriod(int Index) => get_Trade_ItemTradeBillingPeriod(Index);

    /// <summary>
    /// Returns the same line as get_Trade_Item, typed as object.
    /// </summary>
    public object GetTradeItemAsObject(int index) => LineItem(index);

    public void WriteShipToTradePartyItem(string ItemID, string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "")
    {
        // ItemID is the line's position ID (LineID), not its index.
        iXML.TradeItem t = Inv.TradeItems.Find(i => i.LineID == ItemID);
        // Find returns the first line with that ID, so when IDs repeat only the first line gets
        // the address. The party values are filled in by SetParty.
        if (t == null) LastError = "There is no line item with the ID " + ItemID + ".";
        else SetParty(t.Delivery.ShipTo, CompanyName, PostCode, City, Streetline1, Streetline2, CountryCode_2Letter_ISO, CustomerNo, VAT_No, Leitweg_ID, Streetline3, GlobalID, GlobalIDSchemeID);
    }

    /// <summary>
    /// The billing period is replaced as a whole, and both dates are parsed by Date with the same
    /// DateFormat.
    /// </summary>
    public void ItemWriteBillingPeriod(int ItemNo, string StartDateTime, string EndDateTime, string DateFormat = "102") => LineItem(ItemNo)?.Settlement.BillingPeriod = new() { StartDateTime = Date(StartDateTime, DateFormat), EndDateTime = Date(EndDateTime, DateFormat) };

    public int AddProduct_Comfort_Quick(string PositionID, string ProductName, string ProductDescription, string ProductCode, string ProductNote, double BilledQuantity, string QuantityUnit, double GrossPrice_Per_Unit, string CurrencyID, double Discount_per_Unit, string DiscountText, string TAXPercent = "", string TaxTypeCode = "VAT", string TaxExemptionReason = "", string TAXCategoryCode = "", string TotalAmount = "")
    {
        // Net price = gross price less the discount per unit; line total = quantity x net price.
        decimal net = Math.Round((decimal)GrossPrice_Per_Unit - (decimal)Discount_per_Unit, 2, MidpointRounding.AwayFromZero);
        CultureInfo c = CultureInfo.InvariantCulture;
        // A given TotalAmount is kept as it is. Otherwise, quantity 3, gross 10.00 and discount
        // 1.50 give a net price of 8.50 and a total of 25.50.
        if (TotalAmount == "") TotalAmount = Math.Round((decimal)BilledQuantity * net, 2, MidpointRounding.AwayFromZero).ToString("0.00", c);
        // Amounts are formatted with the invariant culture, so decimal points stay points. A zero
        // discount leaves AllowanceAmount empty, so no allowance is added to the gross price. The
        // quantity is written without fixed decimals, so 3 stays "3".
        return AddProduct_Comfort(PositionID, ProductNote, ProductCode, BilledQuantity.ToString(c), QuantityUnit, ProductName, ProductDescription,
            GrossPrice_Per_Unit.ToString("0.00", c), CurrencyID, "", "", false, Discount_per_Unit == 0 ? "" : Discount_per_Unit.ToString("0.00", c), CurrencyID, DiscountText,
            net.ToString("0.00", c), CurrencyID, "", "", TaxTypeCode, TAXCategoryCode, TAXPercent, TaxExemptionReason, TotalAmount, CurrencyID);
    }

    /// <summary>
    /// Passes an empty position ID on, so AddProduct_Comfort numbers the line by its place.
    /// </summary>
    public int AddProduct_Comfort_Quick(string ProductName, string ProductDescription, string ProductCode, string ProductNote, double BilledQuantity, string QuantityUnit, double GrossPrice_Per_Unit, string CurrencyID, double Discount_per_Unit, string DiscountText, string TAXPercent = "", string TaxTypeCode = "VAT", string TaxExemptionReason = "", string TAXCategoryCode = "", string TotalAmount = "") => AddProduct_Comfort_Quick("", ProductName, ProductDescription, ProductCode, ProductNote, BilledQuantity, QuantityUnit, GrossPrice_Per_Unit, CurrencyID,
        Discount_per_Unit, DiscountText, TAXPercent, TaxTypeCode, TaxExemptionReason, TAXCategoryCode, TotalAmount);

    /// <summary>
    /// Turns the number into invariant text and passes every other argument on unchanged.
    /// </summary>
    public int AddProduct_Comfort(int PositionID, string Note, string SellerAssignedID, string BilledQuantity, string QuantityUnit, string ProductName, string ProductDescription, string GrossPrice, string GrossPriceCurrency, string BasisQuantity, string BasisQuantityUnitCode, bool AllowanceChargeIndicator, string AllowanceAmount, string AllowanceAmountCurrencyID, string AllowanceReason, string NetPrice, string NetPriceCurrencyID, string NetPriceBasisQuantity, string NetPriceBasisQauntityUnit, string TaxTypeCode, string TAXCategoryCode, string TAXPercent, string TaxExemptionReason, string TotalAmount, string TotalAmountCurrencyID, string GlobalID = "", string GlobalIDScheme = "") => AddProduct_Comfort(PositionID.ToString(CultureInfo.InvariantCulture), Note, SellerAssignedID, BilledQuantity, QuantityUnit, ProductName, ProductDescription,
        GrossPrice, GrossPriceCurrency, BasisQuantity, BasisQuantityUnitCode, AllowanceChargeIndicator, AllowanceAmount, AllowanceAmountCurrencyID, AllowanceReason,
        NetPrice, NetPriceCurrencyID, NetPriceBasisQuantity, NetPriceBasisQauntityUnit, TaxTypeCode, TAXCategoryCode, TAXPercent, TaxExemptionReason,
        TotalAmount, TotalAmountCurrencyID, GlobalID, GlobalIDScheme);

    /// <summary>
    /// This and the following three methods forward to the line accessors; PositionID is the list
    /// index, not the LineID.
    /// </summary>
    public string get_TradeProductBuyerAssignedID(int PositionID) => get_Trade_ItemTradeBuyerAssignedID(PositionID);

    public void set_TradeProductBuyerAssignedID(int PositionID, string value) => set_Trade_ItemTradeBuyerAssignedID(PositionID, value);

    public string get_TradeProductSellerAssignedID(int PositionID) => get_Trade_ItemTradeSellerAssignedID(PositionID);

    public void set_TradeProductSellerAssignedID(int PositionID, string value) => set_Trade_ItemTradeSellerAssignedID(PositionID, value);

    /// <summary>
    /// Replaces the line's first tax, or adds it when there is none, through
    /// set_Trade_ItemTradeTax.
    /// </summary>
    public void WriteItemTradeTax(int ItemIndex, string RateApplicablePercent, string CategoryCode, string Reason = "", string ExemptionReasonCode = "", string CalculatedAmount = "", string TypeCode = "VAT") => set_Trade_ItemTradeTax(ItemIndex, new() { RateApplicablePercent = RateApplicablePercent, CategoryCode = CategoryCode, ExemptionReason = Reason, ExemptionReasonCode = ExemptionReasonCode, CalculatedAmount = CalculatedAmount, TypeCode = TypeCode });

    public void GetItemTradeTax(int ItemIndex, ref string RateApplicablePercent, ref string CategoryCode, [Optional, DefaultParameterValue("")] ref string Reason, [Optional, DefaultParameterValue("")] ref string ExemptionReasonCode, [Optional, DefaultParameterValue("")] ref string CalculatedAmount, [Optional, DefaultParameterValue("")] ref string TypeCode)
    {
        // A missing line or tax gives the values of a new Trade_Tax whose TypeCode is set to "".
        iXML.Trade_Tax t = get_Trade_ItemTradeTax(ItemIndex) ?? new() { TypeCode = "" };
        (RateApplicablePercent, CategoryCode, Reason, ExemptionReasonCode, CalculatedAmount, TypeCode) = (t.RateApplicablePercent, t.CategoryCode, t.ExemptionReason, t.ExemptionReasonCode, t.CalculatedAmount, t.TypeCode);
    }

    /// <summary>
    /// Sets the percent on the line's last allowance; when the line has only charges or nothing,
    /// LastAllowance appends a new entry first. Without the line this does nothing.
    /// </summary>
    public void AddItemAllowancePercent(int Itemno, string AllowancePercent) => LastAllowance(Itemno)?.CalculationPercent = AllowancePercent;

    /// <summary>
    /// Uses the same allowance as AddItemAllowancePercent, so calling both fills one entry rather
    /// than two.
    /// </summary>
    public void AddItemAllowanceBasisAmount(int Itemno, string AllowanceBasisAmount) => LastAllowance(Itemno)?.BasisAmount = AllowanceBasisAmount;

    public int AddProduct_Comfort(string PositionID, string Note, string SellerAssignedID, string BilledQuantity, string QuantityUnit, string ProductName, string ProductDescription, string GrossPrice, string GrossPriceCurrency, string BasisQuantity, string BasisQuantityUnitCode, bool AllowanceChargeIndicator, string AllowanceAmount, string AllowanceAmountCurrencyID, string AllowanceReason, string NetPrice, string NetPriceCurrencyID, string NetPriceBasisQuantity, string NetPriceBasisQauntityUnit, string TaxTypeCode, string TAXCategoryCode, string TAXPercent, string TaxExemptionReason, string TotalAmount, string TotalAmountCurrencyID, string GlobalID = "", string GlobalIDScheme = "")
    {
        // Returns the new line's position in the list, which every index-based accessor takes, or
        // -1 without an invoice.
        if (Invoice == null)
        {
            LastError = NoInvoice;
            return -1;
        }
        // Without a position ID the line is numbered by its place (1, 2, ...).
        InvoiceTradeItems.InvoiceTradeItem t = new() { LineID = PositionID == "" ? (Invoice.TradeItems.Count + 1).ToString(CultureInfo.InvariantCulture) : PositionID };
        // An empty note adds no note; a given note becomes one note with that content.
        if (Note != "") t.Notes.Add(new() { Content = Note });
        t.Product = new() { SellerAssignedID = SellerAssignedID, Name = ProductName, Description = ProductDescription, GlobalID = GlobalID, GlobalIDScheme = GlobalIDScheme };
        t.Delivery.BilledQuantity = BilledQuantity;
        t.Delivery.BilledQuantityUnitCode = QuantityUnit;
        t.Agreement.GrossPrice = new() { ChargeAmount = GrossPrice, Currency = GrossPriceCurrency, BasisQuantity = BasisQuantity, BasisQuantityUnitCode = BasisQuantityUnitCode };
        // The gross price gets at most one allowance or charge here, and only when an amount is
        // given; its indicator and reason come from the arguments.
        if (AllowanceAmount != "")
            t.Agreement.GrossPrice.AllowanceCharges.Add(new() { ChargeIndicator = AllowanceChargeIndicator, ActualAmount = AllowanceAmount, Currency = AllowanceAmountCurrencyID, Reason = AllowanceReason });
        t.Agreement.NetPrice = new() { ChargeAmount = NetPrice, Currency = NetPriceCurrencyID, BasisQuantity = NetPriceBasisQuantity, BasisQuantityUnitCode = NetPriceBasisQauntityUnit };
        // A tax is added when any of category, percent or exemption reason is given; TaxTypeCode
        // alone does not add one.
        if (TAXCategoryCode + TAXPercent + TaxExemptionReason != "")
            t.Settlement.Taxes.Add(new() { TypeCode = TaxTypeCode, CategoryCode = TAXCategoryCode, RateApplicablePercent = TAXPercent, ExemptionReason = TaxExemptionReason });
        t.Settlement.LineTotalAmount = TotalAmount;
        t.Settlement.LineTotalAmountCurrency = TotalAmountCurrencyID;
        Invoice.TradeItems.Add(t);
        return Invoice.TradeItems.Count - 1;
    }

    // The net price's basis quantity is counted in the billed unit.
    public int AddProduct_Basic(string BilledQuantity, string QuantityUnit, string ProductName, string ProductDescription = "", string GrossPrice = "", string NetPrice = "", string NetPriceBasisQuantity = "", string CurrencyID = "") => AddProduct_Comfort("", "", "", BilledQuantity, QuantityUnit, ProductName, ProductDescription, GrossPrice, CurrencyID, "", "", false, "", "", "",
        NetPrice, CurrencyID, NetPriceBasisQuantity, QuantityUnit, "", "", "", "", "", "");

    /// <summary>
    /// Splits note NoteIndex into its lines and returns line NoteLine. A missing line, note or note
    /// line gives "" with LastError.
    /// </summary>
    public string get_TradeItemNoteLine(int TradeItemIndex, [Optional, DefaultParameterValue(0)] int NoteIndex, [Optional, DefaultParameterValue(0)] int NoteLine) => get_TradeItemNotes(TradeItemIndex, NoteIndex) is string[] lines ? Item(lines, NoteLine, "note line") ?? "" : "";

    public void set_TradeItemNoteLine(int TradeItemIndex, [Optional, DefaultParameterValue(0)] int NoteIndex, [Optional, DefaultParameterValue(0)] int NoteLine, string value)
    {
        // The next note or the next line after the last ones is added.
        List<iXML.TradeItemNote> notes = LineItem(TradeItemIndex)?.Notes;
        // A NoteIndex equal to the note count adds an empty note first, so index 2 on a line with
        // two notes creates the third. Any higher index fails in Item.
        if (notes?.Count == NoteIndex) notes.Add(new());
        iXML.TradeItemNote note = notes == null ? null : Item(notes, NoteIndex, "note");
        if (note == null) return;
        // Lines are split at LF after CRLF becomes LF, and are joined back with LF only. Rewriting
        // any line therefore also turns the note's CRLF endings into LF.
        List<string> lines = new(NoteLines(note));
        if (NoteLine == lines.Count) lines.Add(value);
        else if (Item(lines, NoteLine, "note line") != null) lines[NoteLine] = value;
        note.Content = string.Join("\n", lines);
    }

    /// <summary>
    /// Returns null when the note is missing, because NoteLines passes a null note through.
    /// </summary>
    public string[] get_TradeItemNotes(int TradeItemIndex, int NoteIndex = 0) => NoteLines(get_TradeItemNoteObject(TradeItemIndex, NoteIndex));

    /// <summary>
    /// NoteIndex counts the line's notes in the order they were added or read.
    /// </summary>
    public iXML.TradeItemNote get_TradeItemNoteObject(int TradeItemIndex, int NoteIndex = 0) => GetFrom(TradeItemIndex, t => t.Notes, NoteIndex, "note");

    /// <summary>
    /// Allowances and charges share one count; get_TradeItemAllowances returns both.
    /// </summary>
    public int get_TradeItemAllowanceCount(int TradeItemIndex) => get_Trade_ItemAllowanceChargeCount(TradeItemIndex);

    public iXML.AppliedTradeAllowanceCharge[] get_TradeItemAllowances(int TradeItemIndex) => get_Trade_ItemAllowanceCharges(TradeItemIndex);

    public int get_TradeItemNotesCount(int TradeItemIndex) => LineItem(TradeItemIndex)?.Notes.Count ?? 0;

    /// <summary>
    /// Appends one more tax after any already there, unlike WriteItemTradeTax, which replaces the
    /// first. The index AddTo returns is dropped.
    /// </summary>
    public void AddItemIncludedTradeTax(int ItemIndex, string CalculatedAmount, string TypeCode, string CategoryCode, string RateApplicablePercent, string ExemptionReason = "", string ExemptionReasonCode = "") => AddTo(ItemIndex, t => t.Settlement.Taxes, new() { CalculatedAmount = CalculatedAmount, TypeCode = TypeCode, CategoryCode = CategoryCode, RateApplicablePercent = RateApplicablePercent, ExemptionReason = ExemptionReason, ExemptionReasonCode = ExemptionReasonCode });

    public void TradeItemTaxValues(int ItemNo, ref string ApplicablePercent, ref string CalculatedAmount, ref string TypeCode, ref string CategoryCode, ref string Reason)
    {
        // Calls GetItemTradeTax and throws away the exemption reason code; the ref arguments are
        // passed in that method's order, not in this one's.
        string code = "";
        GetItemTradeTax(ItemNo, ref ApplicablePercent, ref CategoryCode, ref Reason, ref code, ref CalculatedAmount, ref TypeCode);
    }

    /// <summary>
    /// Only the line's first tax is returned; further taxes are written by
    /// get_SpecifiedSupplyChainTradeSettlement but not returned here.
    /// </summary>
    public iXML.Trade_Tax get_TradeItemTax(int ItemNo) => get_Trade_ItemTradeTax(ItemNo);

    /// <summary>
    /// Without the line, returns null with LastError set.
    /// </summary>
    public iXML.DocumentDate get_ActualDeliveryDateItem(int Position) => LineItem(Position)?.Delivery.ActualDeliveryDate;

    public void set_ActualDeliveryDateItem(int Position, iXML.DocumentDate value) => LineItem(Position)?.Delivery.ActualDeliveryDate = value;

    /// <summary>
    /// The string is parsed by Date in the given format and set through set_ActualDeliveryDateItem,
    /// so a missing line changes nothing.
    /// </summary>
    public void setActualDeliveryDateItem(int Position, string DeliveryDateTimeString, string DeliveryDateFormat = "102") => set_ActualDeliveryDateItem(Position, Date(DeliveryDateTimeString, DeliveryDateFormat));

    // A plain TradeItem put in the list is replaced by an InvoiceTradeItem sharing its parts.
    public InvoiceTradeItems.InvoiceTradeItem get_Invoice_TradeItem(int Index) => LineItem(Index) is iXML.TradeItem t ? (InvoiceTradeItems.InvoiceTradeItem)(Invoice.TradeItems[Index] = InvoiceTradeItems.InvoiceTradeItem.Of(t)) : null;

    /// <summary>
    /// Works like set_Trade_Item: it only replaces an existing line.
    /// </summary>
    public void set_Invoice_TradeItem(int Index, InvoiceTradeItems.InvoiceTradeItem value) => set_Trade_Item(Index, value);

    public string get_ItemBuyerID(int ItemNo) => get_Trade_ItemTradeBuyerAssignedID(ItemNo);

    public void set_ItemBuyerID(int ItemNo, string value) => set_Trade_ItemTradeBuyerAssignedID(ItemNo, value);

    public string get_ItemSellerID(int ItemNo) => get_Trade_ItemTradeSellerAssignedID(ItemNo);

    public void set_ItemSellerID(int ItemNo, string value) => set_Trade_ItemTradeSellerAssignedID(ItemNo, value);

    /// <summary>
    /// Returns 0 both for a missing line and for a product without characteristics.
    /// </summary>
    public int get_ApplicableProductCharacteristicsCount(int ProductIndex) => LineItem(ProductIndex)?.Product.Characteristics.Count ?? 0;

    public void getApplicableProductCharacteristics(int ProductIndex, int CharacteristicsIndex, ref string Description, ref string Value, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string ValueMeasure, [Optional, DefaultParameterValue("")] ref string ValueMeasureUnitCode)
    {
        // A missing line or characteristic gives the values of a new ProductCharacteristic in the
        // ref arguments.
        iXML.ProductCharacteristic c = GetFrom(ProductIndex, t => t.Product.Characteristics, CharacteristicsIndex, "product characteristic") ?? new();
        (Description, Value, TypeCode, ValueMeasure, ValueMeasureUnitCode) = (c.Description, c.Value, c.TypeCode, c.ValueMeasure, c.ValueMeasureUnitCode);
    }

    /// <summary>
    /// Returns the characteristic's index on the product, or -1 without the line.
    /// </summary>
    public int addApplicableProductCharacteristics(int ProductIndex, string Description, string Value, string TypeCode = "", string ValueMeasure = "", string ValueMeasureUnitCode = "") => AddTo(ProductIndex, t => t.Product.Characteristics, new() { Description = Description, Value = Value, TypeCode = TypeCode, ValueMeasure = ValueMeasure, ValueMeasureUnitCode = ValueMeasureUnitCode });

    public bool Add_SpecifiedLineTradeSettlement_InvoiceReferencedDocument(int PositionNO, string IssuerAssignedID, string TypeCode, string IssueDateTime = "", string Document_DateFormat = "")
    {
        iXML.TradeItem t = LineItem(PositionNO);
        // Replaces any earlier invoice document on the line. The date goes through Date with
        // Document_DateFormat, which defaults to empty.
        t?.Settlement.InvoiceReferencedDocument = new() { IssuerAssignedID = IssuerAssignedID, TypeCode = TypeCode, IssueDateTime = Date(IssueDateTime, Document_DateFormat) };
        return t != null;
    }

    public void get_SpecifiedLineTradeSettlement_InvoiceReferencedDocument(int PositionNO, ref string IssuerAssignedID, ref string TypeCode, [Optional, DefaultParameterValue("")] ref string IssueDateTime, [Optional, DefaultParameterValue("")] ref string Document_DateFormat)
    {
        // A missing line gives a blank document. Out receives the date arguments by ref, and its
        // result becomes IssuerAssignedID.
        iXML.DeliveryNoteReferencedDocument d = LineItem(PositionNO)?.Settlement.InvoiceReferencedDocument ?? new();
        IssuerAssignedID = Out(d, ref IssueDateTime, ref Document_DateFormat);
        TypeCode = d.TypeCode;
    }

    public void get_SpecifiedLineTradeSettlement_AdditionalReferencedDocument(int PositionNO, int ID, ref string TypeCode, [Optional, DefaultParameterValue("")] ref string IssuerAssignedID, [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode)
    {
        // ID is the index of the document on the line, as Add_SpecifiedLineTradeSettlement_AdditionalReferencedDocument counts them.
        iXML.DeliveryNoteReferencedDocument d = GetFrom(PositionNO, t => t.Settlement.AdditionalReferencedDocuments, ID, "additional referenced document") ?? new();
        (TypeCode, IssuerAssignedID, ReferenceTypeCode) = (d.TypeCode, d.IssuerAssignedID, d.ReferenceTypeCode);
    }

    public void Get_SpecifiedLineTradeSettlement_ReceivableSpecifiedTradeAccountingAccount(int PositionNO, int ItemNo, ref string ID, [Optional, DefaultParameterValue("")] ref string TypeCode)
    {
        // ItemNo is the account's index on the line, not a line number. A missing line or account
        // gives the values of a new account.
        iXML.TradeAccountingAccount a = GetFrom(PositionNO, t => t.Settlement.ReceivableAccounts, ItemNo, "accounting account") ?? new();
        (ID, TypeCode) = (a.ID, a.TypeCode);
    }

    /// <summary>
    /// Returns true exactly when the line exists, since AddTo returns -1 only without the line.
    /// </summary>
    public bool Add_SpecifiedLineTradeSettlement_ReceivableSpecifiedTradeAccountingAccount(int PositionNO, string ID, string TypeCode = "") => AddTo(PositionNO, t => t.Settlement.ReceivableAccounts, new() { ID = ID, TypeCode = TypeCode }) >= 0;

    /// <summary>
    /// The document is appended to the line's list of additional documents, and its index there is
    /// what get_SpecifiedLineTradeSettlement_AdditionalReferencedDocument takes as ID.
    /// </summary>
    public bool Add_SpecifiedLineTradeSettlement_AdditionalReferencedDocument(int PositionNO, string TypeCode, string IssuerAssignedID = "", string ReferenceTypeCode = "") => AddTo(PositionNO, t => t.Settlement.AdditionalReferencedDocuments, new() { TypeCode = TypeCode, IssuerAssignedID = IssuerAssignedID, ReferenceTypeCode = ReferenceTypeCode }) >= 0;

    public XmlElement get_SpecifiedTradeProduct(XmlDocument xmlDoc, iXML.TradeItem TradeItem) => LinePart(xmlDoc, "ram:SpecifiedTradeProduct", TradeItem, (e, line) =>
    {
        iXML.TradeProduct p = line.Product;
        // Children are appended in the order of these calls, and that is their order in the
        // output. GlobalID carries its schemeID attribute.
        Val(e, "ram:GlobalID", p.GlobalID, "schemeID", p.GlobalIDScheme);
        Val(e, "ram:SellerAssignedID", p.SellerAssignedID);
        Val(e, "ram:BuyerAssignedID", p.BuyerAssignedID);
        Val(e, "ram:Name", p.Name);
        Val(e, "ram:Description", p.Description);
        foreach (iXML.ProductCharacteristic c in p.Characteristics)
        {
            XmlElement ce = Add(e, "ram:ApplicableProductCharacteristic");
            Val(ce, "ram:TypeCode", c.TypeCode);
            Val(ce, "ram:Description", c.Description);
            Val(ce, "ram:ValueMeasure", c.ValueMeasure, "unitCode", c.ValueMeasureUnitCode);
            Val(ce, "ram:Value", c.Value);
        }
        foreach (iXML.ProductClassification k in p.Classifications)
        {
            XmlElement ke = Add(e, "ram:DesignatedProductClassification");
            // listVersionID is set only when Val produced a ClassCode element and the version is
            // not empty.
            XmlElement code = Val(ke, "ram:ClassCode", k.ClassCode, "listID", k.ListID);
            if (code != null && k.ListVersionID != "") code.SetAttribute("listVersionID", k.ListVersionID);
            Val(ke, "ram:ClassName", k.ClassName);
        }
        // ram:OriginTradeCountry is made only when a country is given; without the test, an empty
        // wrapper element would be added.
        if (p.OriginCountry != "") Val(Add(e, "ram:OriginTradeCountry"), "ram:ID", p.OriginCountry);
    });

    public XmlElement get_SpecifiedSupplyChainTradeSettlement(XmlDocument xmlDoc, iXML.TradeItem TradeItem) => LinePart(xmlDoc, "ram:SpecifiedLineTradeSettlement", TradeItem, (e, line) =>
    {
        iXML.TradeItemSettlement s = line.Settlement;
        // Writes every tax, then the billing period, every allowance and charge, the total, and
        // the documents and accounts, in that order.
        foreach (iXML.Trade_Tax t in s.Taxes) AddTax(e, "ram:ApplicableTradeTax", t);
        AddPeriod(e, "ram:BillingSpecifiedPeriod", s.BillingPeriod);
        foreach (iXML.AppliedTradeAllowanceCharge a in s.AllowanceCharges) AddAllowanceCharge(e, "ram:SpecifiedTradeAllowanceCharge", a);
        // The summation wrapper appears only when there is a line total, and it carries the
        // total's currency as currencyID.
        if (s.LineTotalAmount != "") Val(Add(e, "ram:SpecifiedTradeSettlementLineMonetarySummation"), "ram:LineTotalAmount", s.LineTotalAmount, "currencyID", s.LineTotalAmountCurrency);
        AddDocument(e, "ram:InvoiceReferencedDocument", s.InvoiceReferencedDocument);
        foreach (iXML.DeliveryNoteReferencedDocument d in s.AdditionalReferencedDocuments) AddDocument(e, "ram:AdditionalReferencedDocument", d);
        foreach (iXML.TradeAccountingAccount a in s.ReceivableAccounts)
            AddGroup(e, "ram:ReceivableSpecifiedTradeAccountingAccount", "ram:ID", a.ID, "ram:TypeCode", a.TypeCode);
    });

    /// <summary>
    /// When TradeItem is null, the line is looked up by ItemNo. The default -1 makes LineItem fail,
    /// and LinePart then returns null with LastError.
    /// </summary>
    public XmlElement get_SpecifiedSupplyChainTradeDelivery(XmlDocument xmlDoc, iXML.TradeItem TradeItem, [Optional, DefaultParameterValue(-1)] int ItemNo) => LinePart(xmlDoc, "ram:SpecifiedLineTradeDelivery", TradeItem ?? LineItem(ItemNo), (e, line) =>
    {
        iXML.TradeDelivery d = line.Delivery;
        Val(e, "ram:BilledQuantity", d.BilledQuantity, "unitCode", d.BilledQuantityUnitCode);
        AddParty(e, "ram:ShipToTradeParty", d.ShipTo);
        // The delivery event is written only when the date has text, and ActualDeliveryDate must
        // not be null at this point.
        if (d.ActualDeliveryDate.DateTimeString != "") AddDate(Add(e, "ram:ActualDeliverySupplyChainEvent"), "ram:OccurrenceDateTime", d.ActualDeliveryDate);
        AddDocument(e, "ram:DeliveryNoteReferencedDocument", d.DeliveryNoteReferencedDocument);
    });

    /// <summary>
    /// Falls back to ItemNo the same way the delivery part does. AddPrice skips a price whose
    /// amount is empty.
    /// </summary>
    public XmlElement get_SpecifiedSupplyChainTradeAgreement(XmlDocument xmlDoc, iXML.TradeItem TradeItem, [Optional, DefaultParameterValue(-1L)] long ItemNo) => LinePart(xmlDoc, "ram:SpecifiedLineTradeAgreement", TradeItem ?? LineItem(ItemNo), (e, line) =>
    {
        iXML.TradeAgreement a = line.Agreement;
        AddDocument(e, "ram:BuyerOrderReferencedDocument", a.BuyerOrderReferencedDocument);
        AddDocument(e, "ram:AdditionalReferencedDocument", a.ReferencedDocument);
        AddPrice(e, "ram:GrossPriceProductTradePrice", a.GrossPrice);
        AddPrice(e, "ram:NetPriceProductTradePrice", a.NetPrice);
    });

    public XmlElement get_AssociatedDocumentLineDocument(XmlDocument xmlDoc, iXML.TradeItem TradeItem) => LinePart(xmlDoc, "ram:AssociatedDocumentLineDocument", TradeItem, (e, line) =>
    {
        // Writes LineID first, then each note through AddNote.
        Val(e, "ram:LineID", line.LineID);
        foreach (iXML.TradeItemNote n in line.Notes) AddNote(e, n);
    });

    // ---------------------------------------------------------------- helpers

    /// <summary>The line at Index, or null with the reason in LastError.</summary>
    internal iXML.TradeItem LineItem(long Index) => Item(Inv.TradeItems, Index, "line item");

    /// <summary>Adds Entry to a list of line Index and returns its index there; -1 with LastError without that line.</summary>
    int AddTo<T>(long Index, Func<iXML.TradeItem, List<T>> list, T Entry)
    {
        iXML.TradeItem t = LineItem(Index);
        if (t == null) return -1;
        list(t).Add(Entry);
        // Add appends, so the count minus one is the new entry's index: a line with two notes
        // returns 2.
        return list(t).Count - 1;
    }

    /// <summary>Entry EntryIndex of a list of line Index, or null with LastError.</summary>
    T GetFrom<T>(long Index, Func<iXML.TradeItem, List<T>> list, long EntryIndex, string what) where T : class => LineItem(Index) is iXML.TradeItem t ? Item(list(t), EntryIndex, what) : null;

    /// <summary>The line's last allowance (not a charge); a new one when it has none.</summary>
    iXML.AppliedTradeAllowanceCharge LastAllowance(int Itemno)
    {
        List<iXML.AppliedTradeAllowanceCharge> list = LineItem(Itemno)?.Settlement.AllowanceCharges;
        // Charges are skipped. When no allowance exists, a new TradeAllowanceCharge is appended,
        // and FindLast then returns the last entry that is not a charge.
        if (list != null && !list.Exists(a => !a.ChargeIndicator)) list.Add(new iXML.TradeAllowanceCharge());
        return list?.FindLast(a => !a.ChargeIndicator);
    }

    /// <summary>
    /// A null note gives null. Lines are split at LF after CRLF becomes LF, so text with no line
    /// break gives one element.
    /// </summary>
    static string[] NoteLines(iXML.TradeItemNote note) => note?.Content.Replace("\r\n", "\n").Split('\n');

    /// <summary>A part of a line, made in xmlDoc and filled with the line for the caller to place; null with LastError without document or line.</summary>
    XmlElement LinePart(XmlDocument xmlDoc, string name, iXML.TradeItem TradeItem, Action<XmlElement, iXML.TradeItem> fill)
    {
        // The element is created with the namespace in RAM but is not attached; the caller appends
        // it, as WriteLines does.
        XmlElement e = xmlDoc != null && TradeItem != null ? xmlDoc.CreateElement(name, RAM) : null;
        if (e == null) LastError = "A line part needs an XmlDocument and a line item.";
        else fill(e, TradeItem);
        return e;
    }

    static void AddPrice(XmlNode parent, string name, iXML.TradePrice p)
    {
        // Writes nothing for a missing price or for one without an amount.
        if (p == null || p.ChargeAmount == "") return;
        XmlElement e = Add(parent, name);
        Val(e, "ram:ChargeAmount", p.ChargeAmount, "currencyID", p.Currency);
        Val(e, "ram:BasisQuantity", p.BasisQuantity, "unitCode", p.BasisQuantityUnitCode);
        foreach (iXML.AppliedTradeAllowanceCharge a in p.AllowanceCharges) AddAllowanceCharge(e, "ram:AppliedTradeAllowanceCharge", a);
    }

    partial void WriteLines(XmlElement transaction, iXML.ZUGFeRD inv)
    {
        XmlDocument doc = transaction.OwnerDocument;
        // Each line becomes one ram:IncludedSupplyChainTradeLineItem with its five parts in this
        // fixed order: document, product, agreement, delivery, settlement.
        foreach (iXML.TradeItem t in inv.TradeItems)
        {
            XmlElement line = Add(transaction, "ram:IncludedSupplyChainTradeLineItem");
            line.AppendChild(get_AssociatedDocumentLineDocument(doc, t));
            line.AppendChild(get_SpecifiedTradeProduct(doc, t));
            line.AppendChild(get_SpecifiedSupplyChainTradeAgreement(doc, t));
            line.AppendChild(get_SpecifiedSupplyChainTradeDelivery(doc, t));
            line.AppendChild(get_SpecifiedSupplyChainTradeSettlement(doc, t));
        }
    }

    iXML.TradePrice ReadPrice(XmlNode line, string path)
    {
        XmlNode e = line.SelectSingleNode(path, ns);
        // A price object is returned even when the path finds nothing; its fields then come from
        // Text and Attr given a null node.
        iXML.TradePrice p = new() { ChargeAmount = Text(e, "ram:ChargeAmount"), Currency = Attr(e, "ram:ChargeAmount", "currencyID"), BasisQuantity = Text(e, "ram:BasisQuantity"), BasisQuantityUnitCode = Attr(e, "ram:BasisQuantity", "unitCode") };
        foreach (XmlNode a in Nodes(e, "ram:AppliedTradeAllowanceCharge")) p.AllowanceCharges.Add(ReadAllowanceCharge<iXML.AppliedTradeAllowanceCharge>(a));
        return p;
    }

    partial void ReadLines(XmlNode transaction, iXML.ZUGFeRD inv)
    {
        // The four prefixes are the part paths below each line. Every line read becomes a new
        // InvoiceTradeItem appended after any lines inv already has.
        const string P = "ram:SpecifiedTradeProduct/", A = "ram:SpecifiedLineTradeAgreement/", D = "ram:SpecifiedLineTradeDelivery/", S = "ram:SpecifiedLineTradeSettlement/";
        foreach (XmlNode l in Nodes(transaction, "ram:IncludedSupplyChainTradeLineItem"))
        {
            InvoiceTradeItems.InvoiceTradeItem t = new() { LineID = Text(l, "ram:AssociatedDocumentLineDocument/ram:LineID") };
            foreach (XmlNode n in Nodes(l, "ram:AssociatedDocumentLineDocument/ram:IncludedNote")) t.Notes.Add(ReadNote<iXML.TradeItemNote>(n));
            iXML.TradeProduct p = t.Product;
            p.GlobalID = Text(l, P + "ram:GlobalID");
            p.GlobalIDScheme = Attr(l, P + "ram:GlobalID", "schemeID");
            p.SellerAssignedID = Text(l, P + "ram:SellerAssignedID");
            p.BuyerAssignedID = Text(l, P + "ram:BuyerAssignedID");
            p.Name = Text(l, P + "ram:Name");
            p.Description = Text(l, P + "ram:Description");
            foreach (XmlNode c in Nodes(l, P + "ram:ApplicableProductCharacteristic"))
                p.Characteristics.Add(new() { TypeCode = Text(c, "ram:TypeCode"), Description = Text(c, "ram:Description"), ValueMeasure = Text(c, "ram:ValueMeasure"), ValueMeasureUnitCode = Attr(c, "ram:ValueMeasure", "unitCode"), Value = Text(c, "ram:Value") });
            foreach (XmlNode k in Nodes(l, P + "ram:DesignatedProductClassification"))
                p.Classifications.Add(new() { ClassCode = Text(k, "ram:ClassCode"), ListID = Attr(k, "ram:ClassCode", "listID"), ListVersionID = Attr(k, "ram:ClassCode", "listVersionID"), ClassName = Text(k, "ram:ClassName") });
            p.OriginCountry = Text(l, P + "ram:OriginTradeCountry/ram:ID");
            iXML.TradeAgreement a = t.Agreement;
            // Where ReadDocument finds nothing, ?? keeps the document the new item already had, so
            // these properties keep a fresh item's values.
            a.BuyerOrderReferencedDocument = ReadDocument<iXML.DeliveryNoteReferencedDocument>(l, A + "ram:BuyerOrderReferencedDocument") ?? a.BuyerOrderReferencedDocument;
            a.ReferencedDocument = ReadDocument<iXML.Attachment>(l, A + "ram:AdditionalReferencedDocument") ?? a.ReferencedDocument;
            a.GrossPrice = ReadPrice(l, A + "ram:GrossPriceProductTradePrice");
            a.NetPrice = ReadPrice(l, A + "ram:NetPriceProductTradePrice");
            iXML.TradeDelivery d = t.Delivery;
            d.BilledQuantity = Text(l, D + "ram:BilledQuantity");
            d.BilledQuantityUnitCode = Attr(l, D + "ram:BilledQuantity", "unitCode");
            // The party, date and period are assigned whatever the read returns, unlike the
            // documents, which keep their earlier value through ??.
            d.ShipTo = ReadParty(l, D + "ram:ShipToTradeParty");
            d.ActualDeliveryDate = ReadDate(l, D + "ram:ActualDeliverySupplyChainEvent/ram:OccurrenceDateTime");
            d.DeliveryNoteReferencedDocument = ReadDocument<iXML.DeliveryNoteReferencedDocument>(l, D + "ram:DeliveryNoteReferencedDocument") ?? d.DeliveryNoteReferencedDocument;
            iXML.TradeItemSettlement s = t.Settlement;
            // Taxes are appended in document order, so index 0 is the first
            // ram:ApplicableTradeTax, which get_Trade_ItemTradeTax returns.
            foreach (XmlNode x in Nodes(l, S + "ram:ApplicableTradeTax")) s.Taxes.Add(ReadTax<iXML.Trade_Tax>(x));
            s.BillingPeriod = ReadPeriod(l, S + "ram:BillingSpecifiedPeriod");
            // Line-level entries are read as TradeAllowanceCharge, the type
            // addItemSpecifiedTradeAllowanceCharge also stores, while ReadPrice reads price-level
            // ones as AppliedTradeAllowanceCharge.
            foreach (XmlNode x in Nodes(l, S + "ram:SpecifiedTradeAllowanceCharge")) s.AllowanceCharges.Add(ReadAllowanceCharge<iXML.TradeAllowanceCharge>(x));
            s.LineTotalAmount = Text(l, S + "ram:SpecifiedTradeSettlementLineMonetarySummation/ram:LineTotalAmount");
            s.LineTotalAmountCurrency = Attr(l, S + "ram:SpecifiedTradeSettlementLineMonetarySummation/ram:LineTotalAmount", "currencyID");
            s.InvoiceReferencedDocument = ReadDocument<iXML.DeliveryNoteReferencedDocument>(l, S + "ram:InvoiceReferencedDocument") ?? s.InvoiceReferencedDocument;
            // Each matched node is its own document and is read with the path "." relative to
            // itself.
            foreach (XmlNode x in Nodes(l, S + "ram:AdditionalReferencedDocument")) s.AdditionalReferencedDocuments.Add(ReadDocument<iXML.DeliveryNoteReferencedDocument>(x, "."));
            foreach (XmlNode x in Nodes(l, S + "ram:ReceivableSpecifiedTradeAccountingAccount"))
                s.ReceivableAccounts.Add(new() { ID = Text(x, "ram:ID"), TypeCode = Text(x, "ram:TypeCode") });
            inv.TradeItems.Add(t);
        }
    }
}
