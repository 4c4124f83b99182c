/*
 * Moves an invoice object to and from CSV text by walking its fields with reflection. CsvFiles
 * lists each file with a getter for its rows and with columns that pair a heading with a dotted
 * field path, where a numeric segment indexes a list. For output, Table and SaveAsXeroCSV read
 * values with Get and format them with CsvText, and WriteFiles writes them. For input, ImportCSV
 * splits each file with CsvRows and Load stores its cells with Set into a new invoice, which
 * replaces Invoice only after every named file has loaded.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace AlviNia;

public partial class XML
{
    /// <summary>
    /// Writes a header row of the column names before each '=' and then one row for each trade
    /// item, so invoice-level values repeat on every row.
    /// </summary>
    public bool SaveAsXeroCSV(string OutputCSV, bool DoOverwrite = false)
    {
        string Value(string c, int k)
        {
            // The text after '=' is a path, and '#' points it at the current item:
            // "#.Product.Name" with k = 1 reads "TradeItems.1.Product.Name". An empty path such as
            // "POAddressLine4=" matches no field and gives an empty cell.
            string v = Get(Invoice, c.Substring(c.IndexOf('=') + 1).Replace("#", "TradeItems." + k));
            // The test matches the InvoiceDate and DueDate columns; a value that is not exactly
            // eight digits, including an empty one, passes unchanged.
            return c.Contains("Date=") ? Regex.Replace(v, @"^(\d{4})(\d\d)(\d\d)$", "$3/$2/$1") : v;
        }
        return WriteFiles(DoOverwrite, new[] { OutputCSV }, _ => CsvText(new[] { XeroCols.Select(c => c.Split('=')[0]) }.Concat(Invoice.TradeItems.Select((t, k) => XeroCols.Select(c => Value(c, k)))), ","));
    }

    /// <summary>
    /// These numbers index CsvFiles: 2 is Items, 3 is Totals and 4 is Allowances.
    /// </summary>
    public string ReadTotalsCSV(string Seperator_Char = ",") => Table(3, Seperator_Char);

    public string ReadTradeItemCSV(string Seperator_Char = ",") => Table(2, Seperator_Char);

    public string ReadTradeAllowanceChargesCSV(string Seperator_Char = ",") => Table(4, Seperator_Char);

    public bool CreateCSV([Optional, DefaultParameterValue("")] ref string SellerPath, [Optional, DefaultParameterValue("")] ref string BuyerPath, [Optional, DefaultParameterValue("")] ref string ItemsPath, [Optional, DefaultParameterValue("")] ref string TotalsPath, [Optional, DefaultParameterValue("")] ref string AllowancesPath, bool DoOverWriteFiles = false, string Seperator_Char = ",")
    {
        // WriteFiles' index i matches the CsvFiles index, so only the first five files (Seller to
        // Allowances) are written. Empty ref paths come back holding the default paths that were
        // used.
        return WriteFiles(DoOverWriteFiles, CsvPaths(ref SellerPath, ref BuyerPath, ref ItemsPath, ref TotalsPath, ref AllowancesPath), i => Table(i, Seperator_Char));
    }

    public bool ImportCSV([Optional, DefaultParameterValue("")] ref string SellerPath, [Optional, DefaultParameterValue("")] ref string BuyerPath, [Optional, DefaultParameterValue("")] ref string ItemsPath, [Optional, DefaultParameterValue("")] ref string TotalsPath, [Optional, DefaultParameterValue("")] ref string AllowancesPath, string SeperatorChar = ",", string ImportCharacterSet = "", string deliverto = "", string deliverfrom = "")
    {
        // Empty paths become default files in TempFolder, so these five files are always read, and
        // one that does not exist makes File.ReadAllText throw.
        string[] p = CsvPaths(ref SellerPath, ref BuyerPath, ref ItemsPath, ref TotalsPath, ref AllowancesPath);
        // Filling a new invoice leaves at their defaults any fields that no file supplies.
        var v = new iXML.ZUGFeRD();
        return Attempt(false, () =>
        {
            Encoding e = string.IsNullOrEmpty(ImportCharacterSet) ? Encoding.UTF8 : Encoding.GetEncoding(ImportCharacterSet);
            // The positions in q line up with CsvFiles: 0 to 4 are the five paths, 5 is ShipTo and
            // 6 is ShipFrom. An empty deliverto or deliverfrom is skipped.
            string[] q = p.Concat(new[] { deliverto, deliverfrom }).ToArray();
            for (int i = 0; i < q.Length; i++)
                if (!string.IsNullOrEmpty(q[i])) Load(CsvFiles[i].Rows(v), CsvFiles[i].Cols, File.ReadAllText(q[i], e), SeperatorChar);
            Invoice = v;
            return true;
        });
    }

    /// <summary>Xero's sales invoice columns and the paths of their values, "#" the line; dates become DD/MM/YYYY.</summary>
    static readonly string[] XeroCols = ("*ContactName=Buyer.Name,EmailAddress=Buyer.Email,POAddressLine1=Buyer.Street1,POAddressLine2=Buyer.Street2,POAddressLine3=Buyer.Street3,POAddressLine4=,POCity=Buyer.City," +
        "PORegion=Buyer.CountrySubDivision,POPostalCode=Buyer.PostCode,POCountry=Buyer.Country,*InvoiceNumber=InvoiceID,Reference=Buyer.LeitwegID,*InvoiceDate=InvoiceDate.DateTimeString," +
        "*DueDate=PaymentTerms.0.DueDate.DateTimeString,Total=Totals.6,InventoryItemCode=#.Product.SellerAssignedID,*Description=#.Product.Name,*Quantity=#.Delivery.BilledQuantity," +
        "*UnitAmount=#.Agreement.NetPrice.ChargeAmount,Discount=#.Settlement.AllowanceCharges.0.CalculationPercent,*AccountCode=#.Settlement.ReceivableAccounts.0.ID," +
        "*TaxType=#.Settlement.Taxes.0.RateApplicablePercent,TaxAmount=#.Settlement.Taxes.0.CalculatedAmount,TrackingName1=,TrackingOption1=,TrackingName2=,TrackingOption2=,Currency=Currency,BrandingTheme=").Split(',');

    /// <summary>Columns of the text and boolean fields of a row's parts, each a path of fields and list indexes.</summary>
    static (string Head, string Path)[] Cols(Type row, params string[] parts) => parts.SelectMany(p => p.Split('.').Where(s => s != "").Aggregate(row, (t, s) => t.IsGenericType ? t.GetGenericArguments()[0] : t.GetField(s).FieldType)
        .GetFields().Where(f => f.FieldType == typeof(string) || f.FieldType == typeof(bool)).Select(f => (p + f.Name, p + f.Name))).ToArray();

    /// <summary>
    /// Cols resolves "TaxRegistrations.0." through the list's element type, so party columns are
    /// the party's own string and bool fields plus those of two registrations. Each heading is the
    /// same as its path.
    /// </summary>
    static readonly (string Head, string Path)[] PartyCols = Cols(typeof(iXML.TradeParty), "", "TaxRegistrations.0.", "TaxRegistrations.1.");

    /// <summary>Files of CreateCSV and ImportCSV: name, rows (object or list), columns; Totals has the invoice's own fields too.</summary>
    static readonly (string Name, Func<iXML.ZUGFeRD, object> Rows, (string Head, string Path)[] Cols)[] CsvFiles =
    {
        ("Seller", v => v.Seller, PartyCols), ("Buyer", v => v.Buyer, PartyCols),
        ("Items", v => v.TradeItems, Cols(typeof(iXML.TradeItem), "", "Notes.0.", "Product.", "Agreement.GrossPrice.", "Agreement.GrossPrice.AllowanceCharges.0.", "Agreement.NetPrice.", "Delivery.", "Settlement.Taxes.0.", "Settlement.", "Settlement.AllowanceCharges.0.")),
        ("Totals", v => v, Cols(typeof(iXML.ZUGFeRD), "", "InvoiceDate.", "Notes.0.", "PaymentTerms.0.", "PaymentTerms.0.DueDate.")
            .Concat(Enum.GetNames(typeof(iXML.SummationType)).SelectMany((n, i) => new[] { (n, "Totals." + i), (n + "Currency", "TotalCurrencies." + i) })).ToArray()),
        ("Allowances", v => v.AllowanceCharges, Cols(typeof(iXML.TradeAllowanceCharge), "", "Taxes.0.")), ("ShipTo", v => v.ShipTo, PartyCols), ("ShipFrom", v => v.ShipFrom, PartyCols)
    };

    string Table(int i, string sep)
    {
        var (_, rows, cols) = CsvFiles[i];
        object r = rows(Inv);
        // A list gives one row per entry and a single object gives one row, always after the
        // heading row.
        return Invoice == null ? "" : CsvText(new[] { cols.Select(c => c.Head) }.Concat((r as IList ?? new[] { r }).Cast<object>().Select(o => cols.Select(c => Get(o, c.Path)))), sep);
    }

    /// <summary>Fills rows (an object, or a list getting an entry per row) from CSV text, columns found by heading.</summary>
    static void Load(object rows, (string Head, string Path)[] cols, string text, string sep)
    {
        // Row 0 holds the headings. Columns are matched by name, so their order does not matter,
        // unknown headings are ignored, and cells beyond the heading row's length are dropped.
        var t = CsvRows(text, sep);
        foreach (string[] r in t.Skip(1))
        {
            // A list gets a new entry for each data row, while a single object is written again by
            // every row, so its last row wins.
            object o = rows is IList l ? NewEntry(l) : rows;
            for (int j = 0; j < Math.Min(r.Length, t[0].Length); j++)
                foreach (var c in cols.Where(c => c.Head == t[0][j])) Set(o, c.Path, r[j]);
        }
    }

    /// <summary>
    /// IList.Add returns the new index, which is then used to read back the entry that was just
    /// created.
    /// </summary>
    static object NewEntry(IList l) => l[l.Add(Activator.CreateInstance(l.GetType().GetGenericArguments()[0]))];

    /// <summary>A field or list entry; null where missing, unless add makes the list entry.</summary>
    static object Field(object o, string name, bool add = false) => o is IList l ? (int.Parse(name) < l.Count ? l[int.Parse(name)] : add ? NewEntry(l) : null) : o?.GetType().GetField(name)?.GetValue(o);

    /// <summary>
    /// A missing field or an out-of-range index gives null, so the result is "" rather than an
    /// exception. A bool field reads as "True" or "False".
    /// </summary>
    static string Get(object o, string path) => Convert.ToString(path.Split('.').Aggregate(o, (x, s) => Field(x, s)));

    static void Set(object o, string path, string value)
    {
        string[] p = path.Split('.');
        // Entries are created along the path only for a non-empty value, so empty cells never make
        // lists grow.
        o = p.Take(p.Length - 1).Aggregate(o, (x, s) => Field(x, s, value != ""));
        // A numeric last segment sets a list slot. A bool field goes through bool.Parse, which
        // throws on an empty cell or on text other than true or false.
        if (o is IList a) a[int.Parse(p.Last())] = value;
        else if (o?.GetType().GetField(p.Last()) is var f && f != null) f.SetValue(o, f.FieldType == typeof(bool) ? (object)bool.Parse(value) : value);
    }

    /// <summary>
    /// A cell is quoted when it holds sep, a quote, CR or LF, with inner quotes doubled, so a"b
    /// becomes "a""b". Every row ends in CRLF.
    /// </summary>
    static string CsvText(IEnumerable<IEnumerable<string>> rows, string sep) =>
        string.Concat(rows.Select(r => string.Join(sep, r.Select(s => s.Contains(sep) || Regex.IsMatch(s, "[\"\r\n]") ? "\"" + s.Replace("\"", "\"\"") + "\"" : s)) + "\r\n"));

    /// <summary>The rows of CSV text; a quoted field may hold sep, line breaks and doubled quotes.</summary>
    static List<string[]> CsvRows(string text, string sep)
    {
        var rows = new List<string[]>();
        var row = new List<string>();
        string s = Regex.Escape(sep);
        // \G makes each match start where the previous one ended. Group 1 is a quoted field, or a
        // run of characters without sep or a line break; group 2 is what ends it: sep, a line
        // break or the end of the text.
        foreach (Match m in Regex.Matches(text, "\\G(\"(?:[^\"]|\"\")*\"|(?:(?!" + s + ")[^\r\n])*)(" + s + "|\r?\n|$)"))
        {
            string f = m.Groups[1].Value;
            row.Add(f.StartsWith("\"") ? f.Substring(1, f.Length - 2).Replace("\"\"", "\"") : f);
            // A separator keeps the row open for its next field.
            if (m.Groups[2].Value == sep) continue;
            // A row with a single empty field, such as a blank line or the empty match after a
            // final CRLF, is dropped. "a,b\r\n" therefore yields only [a, b].
            if (row.Count > 1 || f != "") rows.Add(row.ToArray());
            row.Clear();
        }
        return rows;
    }

    /// <summary>The five paths; one left empty gets its default file in TempFolder.</summary>
    string[] CsvPaths(ref string s, ref string b, ref string i, ref string t, ref string a)
    {
        string D(string p, int n) => string.IsNullOrEmpty(p) ? Path.Combine(TempFolder, CsvFiles[n].Name + ".csv") : p;
        // Each assignment also stores the chosen path back into the caller's ref argument.
        return new[] { s = D(s, 0), b = D(b, 1), i = D(i, 2), t = D(t, 3), a = D(a, 4) };
    }

    /// <summary>Writes text(i) to paths[i]; false with LastError without invoice, on failure, or over an existing file unless overwrite.</summary>
    bool WriteFiles(bool overwrite, string[] paths, Func<int, string> text)
    {
        // Every path is checked before anything is written, so one existing file stops all of
        // them.
        string f = overwrite ? null : paths.FirstOrDefault(File.Exists);
        if (Invoice == null || f != null) LastError = Invoice == null ? NoInvoice : "The file exists already: " + f;
        return Invoice != null && f == null && Attempt(false, () =>
        {
            // An exception partway through leaves the earlier files already written.
            for (int i = 0; i < paths.Length; i++) File.WriteAllText(paths[i], text(i), Encoding.UTF8);
            return true;
        });
    }
}
