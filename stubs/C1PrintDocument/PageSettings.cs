// Stand-in for the C1.C1PrintDocument library (not available here): printer and page settings.
// They take any printer name and offer the standard paper sizes, sources and resolutions with their
// kinds, as .NET does, without asking the printer; they start with this machine's default printer,
// and the print path hands them on as System.Drawing.Printing settings to the named printer when it
// is installed, else to the default printer.
using System;
using System.Drawing.Printing;
using System.Linq;
using System.Reflection;

namespace C1.C1PrintDocument
{
    public class DocumentPrinterSettings : PrinterSettings
    {
        string _name = new PrinterSettings().PrinterName;

        /// <summary>
        /// Like the lists below, this property hides the System.Drawing member rather than
        /// overriding it, so code that holds the object as a plain PrinterSettings gets the base
        /// class's printer name and lists, which do come from the printer.
        /// </summary>
        public new string PrinterName { get { return _name; } set { _name = value ?? ""; } }

        public new PaperSizeCollection PaperSizes
        {
            get { return new PaperSizeCollection(StandardPapers.Select(p => MakePaperSize(p.Item1, p.Item2, p.Item3, p.Item4)).ToArray()); }
        }

        public new PaperSourceCollection PaperSources
        {
            get
            {
                return new PaperSourceCollection(Enum.GetValues(typeof(PaperSourceKind)).Cast<PaperSourceKind>()
                    .Select(k => new PaperSource { SourceName = k.ToString(), RawKind = (int)k }).ToArray());
            }
        }

        public new PrinterResolutionCollection PrinterResolutions
        {
            get
            {
                return new PrinterResolutionCollection(new[] { PrinterResolutionKind.High, PrinterResolutionKind.Medium, PrinterResolutionKind.Low, PrinterResolutionKind.Draft, PrinterResolutionKind.Custom }
                    .Select(MakeResolution).ToArray());
            }
        }

        /// <summary>The printer that printing goes to: see the note at the top of this file.</summary>
        internal string TargetPrinter()
        {
            if (InstalledPrinters.Cast<string>().Contains(_name)) return _name;
            return new PrinterSettings().PrinterName;
        }

        internal static readonly Tuple<string, PaperKind, int, int>[] StandardPapers =
        {
            P("Letter", PaperKind.Letter, 850, 1100), P("Letter Small", PaperKind.LetterSmall, 850, 1100),
            P("Tabloid", PaperKind.Tabloid, 1100, 1700), P("Ledger", PaperKind.Ledger, 1700, 1100),
            P("Legal", PaperKind.Legal, 850, 1400), P("Statement", PaperKind.Statement, 550, 850),
            P("Executive", PaperKind.Executive, 725, 1050), P("A3", PaperKind.A3, 1169, 1654),
            P("A4", PaperKind.A4, 827, 1169), P("A4 Small", PaperKind.A4Small, 827, 1169),
            P("A5", PaperKind.A5, 583, 827), P("B4", PaperKind.B4, 984, 1390), P("B5", PaperKind.B5, 717, 1012),
            P("Folio", PaperKind.Folio, 850, 1300), P("Quarto", PaperKind.Quarto, 846, 1083),
            P("10x14", PaperKind.Standard10x14, 1000, 1400), P("11x17", PaperKind.Standard11x17, 1100, 1700),
            P("Note", PaperKind.Note, 850, 1100), P("Envelope #9", PaperKind.Number9Envelope, 387, 887),
            P("Envelope #10", PaperKind.Number10Envelope, 412, 950), P("Envelope #11", PaperKind.Number11Envelope, 450, 1037),
            P("Envelope #12", PaperKind.Number12Envelope, 475, 1100), P("Envelope #14", PaperKind.Number14Envelope, 500, 1150),
            P("C Sheet", PaperKind.CSheet, 1700, 2200), P("D Sheet", PaperKind.DSheet, 2200, 3400), P("E Sheet", PaperKind.ESheet, 3400, 4400),
            P("Envelope DL", PaperKind.DLEnvelope, 433, 866), P("Envelope C5", PaperKind.C5Envelope, 638, 902),
            P("Envelope C3", PaperKind.C3Envelope, 1276, 1803), P("Envelope C4", PaperKind.C4Envelope, 902, 1276),
            P("Envelope C6", PaperKind.C6Envelope, 449, 638), P("Envelope C65", PaperKind.C65Envelope, 449, 902),
            P("Envelope B4", PaperKind.B4Envelope, 984, 1390), P("Envelope B5", PaperKind.B5Envelope, 693, 984),
            P("Envelope B6", PaperKind.B6Envelope, 693, 492), P("Envelope Italy", PaperKind.ItalyEnvelope, 433, 906),
            P("Envelope Monarch", PaperKind.MonarchEnvelope, 387, 750), P("Envelope Personal", PaperKind.PersonalEnvelope, 362, 650),
            P("US Std Fanfold", PaperKind.USStandardFanfold, 1488, 1100), P("German Std Fanfold", PaperKind.GermanStandardFanfold, 850, 1200),
            P("German Legal Fanfold", PaperKind.GermanLegalFanfold, 850, 1300),
        };

        static Tuple<string, PaperKind, int, int> P(string n, PaperKind k, int w, int h) { return Tuple.Create(n, k, w, h); }

        internal static PaperSize MakePaperSize(string name, PaperKind kind, int width, int height)
        {
            PaperSize p = new PaperSize(name, width, height);
            p.RawKind = (int)kind;
            return p;
        }

        static PrinterResolution MakeResolution(PrinterResolutionKind kind)
        {
            PrinterResolution r = new PrinterResolution();
            r.Kind = kind;
            r.X = r.Y = kind == PrinterResolutionKind.High ? 600 : kind == PrinterResolutionKind.Low ? 150 : kind == PrinterResolutionKind.Draft ? 75 : 300;
            return r;
        }
    }

    /// <summary>Page settings kept by the stand-in itself (see the note at the top of this file).</summary>
    public class DocumentPageSettings : PageSettings
    {
        public DocumentPageSettings() : this(new DocumentPrinterSettings()) { }
        public DocumentPageSettings(DocumentPrinterSettings printer)
        {
            PrinterSettings = printer;
            PaperSize = printer.PaperSizes.Cast<PaperSize>().First(p => p.Kind == PaperKind.Letter);
            PaperSource = printer.PaperSources.Cast<PaperSource>().First(p => p.Kind == PaperSourceKind.AutomaticFeed);
            PrinterResolution = printer.PrinterResolutions[0];
            Margins = new Margins(100, 100, 100, 100);
            Color = true;
        }

        /// <summary>
        /// These properties hide those of System.Drawing's PageSettings, which fall back to the
        /// printer's defaults when unset, so code holding the object as a plain PageSettings sees
        /// the base values instead; CopyTo is what carries these onto a real PageSettings.
        /// </summary>
        public new DocumentPrinterSettings PrinterSettings { get; set; }
        public new PaperSize PaperSize { get; set; }
        public new PaperSource PaperSource { get; set; }
        public new PrinterResolution PrinterResolution { get; set; }
        public new Margins Margins { get; set; }
        public new bool Color { get; set; }
        public new bool Landscape { get; set; }

        /// <summary>The settings as System.Drawing.Printing settings for the given printer.</summary>
        internal void CopyTo(PageSettings target)
        {
            target.Landscape = Landscape;
            target.Margins = (Margins)Margins.Clone();
            target.Color = Color;
            // System.Drawing gives a PaperSize made from a name and size the kind Custom, so only
            // the paper's name and size reach the target, not its standard kind; paper source and
            // resolution are not handed on here at all.
            target.PaperSize = new PaperSize(PaperSize.PaperName, PaperSize.Width, PaperSize.Height);
        }

        /// <summary>Takes the page settings a dialog chose.</summary>
        internal void CopyFrom(PageSettings source)
        {
            Landscape = source.Landscape;
            Margins = (Margins)source.Margins.Clone();
            PaperSize p = source.PaperSize;
            if (p == null) return;
            Tuple<string, PaperKind, int, int> std = DocumentPrinterSettings.StandardPapers.FirstOrDefault(s => s.Item3 == p.Width && s.Item4 == p.Height);
            PaperSize = std == null ? p : DocumentPrinterSettings.MakePaperSize(std.Item1, std.Item2, std.Item3, std.Item4);
        }
    }
}
