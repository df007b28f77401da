// Stands in for the 3D CAD host's drawing sheets, notes, text styles and print managers (full host and Apprentice server).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

namespace Inventor
{
    public enum PaperSizeEnum
    {
        kPaperSizeCustom = 14337,
        kPaperSizeLetter = 14338,
        kPaperSizeA4 = 14347,
    }

    public enum PrintColorModeEnum
    {
        kPrintDefaultColorMode = 14593,
        kPrintColorPalette = 14594,
        kPrintGrayScalePalette = 14595,
    }

    public enum PrintOrientationEnum
    {
        kDefaultOrientation = 14849,
        kLandscapeOrientation = 14850,
        kPortraitOrientation = 14851,
    }

    public enum PrintRangeEnum
    {
        kPrintAllSheets = 15105,
        kPrintCurrentSheet = 15106,
        kPrintSheetRange = 15107,
    }

    public enum PrintScaleModeEnum
    {
        kPrintFullScale = 15361,
        kPrintBestFitScale = 15362,
        kPrintCustomScale = 15363,
    }

    public enum PageOrientationTypeEnum
    {
        kDefaultPageOrientation = 10241,
        kLandscapePageOrientation = 10242,
        kPortraitPageOrientation = 10243,
    }

    public enum StyleLocationEnum
    {
        kLocalStyleLocation = 51201,
        kLibraryStyleLocation = 51202,
        kBothStyleLocation = 51203,
    }

    public partial class Point2d
    {
        internal Point2d(double x, double y)
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// X and Y are read-only in this stub, unlike the host's Point2d, whose coordinates can be
        /// set after creation.
        /// </summary>
        public double X { get; private set; }
        public double Y { get; private set; }
    }

    public partial class TransientGeometry
    {
        public Point2d CreatePoint2d(double XCoord, double YCoord)
        {
            return new Point2d(XCoord, YCoord);
        }
    }

    public partial class Color
    {
        internal Color(byte red, byte green, byte blue, double opacity)
        {
            Red = red;
            Green = green;
            Blue = blue;
            Opacity = opacity;
        }

        public byte Red { get; private set; }
        public byte Green { get; private set; }
        public byte Blue { get; private set; }
        public double Opacity { get; private set; }
    }

    public partial class TransientObjects
    {
        public Color CreateColor(byte Red, byte Green, byte Blue, double Opacity)
        {
            return new Color(Red, Green, Blue, Opacity);
        }
    }

    public partial class GeneralOptions
    {
        public bool ShowStartupDialog { get; set; } = true;
    }

    public partial class Application
    {
        private readonly TransientGeometry m_transientGeometry = new TransientGeometry();
        private readonly GeneralOptions m_generalOptions = new GeneralOptions();

        public TransientGeometry TransientGeometry { get { CheckRunning(); return m_transientGeometry; } }
        public GeneralOptions GeneralOptions { get { CheckRunning(); return m_generalOptions; } }
    }

    public partial class CommandManager
    {
        /// <summary>No command runs in the stand-in; nothing to stop.</summary>
        public void StopActiveCommand()
        {
        }
    }

    /// <summary>
    /// A drawing sheet (sizes in cm). In a model file: Sheet elements with Name, Width, Height and
    /// Orientation (Landscape/Portrait); a drawing without any has one A-size landscape sheet.
    /// </summary>
    public partial class Sheet
    {
        private readonly Sheets m_owner;

        internal Sheet(Sheets owner, XmlElement e)
        {
            m_owner = owner;
            Name = e.GetAttribute("Name");
            width = double.Parse(e.GetAttribute("Width"), CultureInfo.InvariantCulture);
            height = double.Parse(e.GetAttribute("Height"), CultureInfo.InvariantCulture);
            switch (e.GetAttribute("Orientation"))
            {
                case "Landscape": Orientation = PageOrientationTypeEnum.kLandscapePageOrientation; break;
                case "Portrait": Orientation = PageOrientationTypeEnum.kPortraitPageOrientation; break;
                default: Orientation = PageOrientationTypeEnum.kDefaultPageOrientation; break;
            }
            // Every sheet gets a border in this stub, unlike the host, where Sheet.Border is null
            // for a sheet drawn without one.
            Border = new Border(this);
            DrawingNotes = new DrawingNotes();
        }

        internal Sheet(Sheets owner, string name, double w, double h)
        {
            m_owner = owner;
            Name = name;
            width = w;
            height = h;
            Orientation = PageOrientationTypeEnum.kLandscapePageOrientation;
            Border = new Border(this);
            DrawingNotes = new DrawingNotes();
        }

        public string Name { get; private set; }
        public double width { get; private set; }
        public double height { get; private set; }
        public PageOrientationTypeEnum Orientation { get; private set; }
        public Border Border { get; private set; }
        public DrawingNotes DrawingNotes { get; private set; }

        public void Activate()
        {
            m_owner.Active = this;
        }
    }

    /// <summary>1-based.</summary>
    public partial class Sheets : IEnumerable
    {
        private readonly List<Sheet> m_list = new List<Sheet>();

        internal Sheets(XmlElement root)
        {
            if (root != null)
                foreach (XmlElement e in root.GetElementsByTagName("Sheet"))
                    m_list.Add(new Sheet(this, e));
            if (m_list.Count == 0)
                m_list.Add(new Sheet(this, "Sheet:1", 27.94, 21.59));
            Active = m_list[0];
        }

        internal Sheet Active { get; set; }

        public int Count { get { return m_list.Count; } }

        public Sheet this[int Index]
        {
            get { return m_list[Index - 1]; }
        }

        internal int IndexOf(Sheet sheet)
        {
            return m_list.IndexOf(sheet) + 1;
        }

        public IEnumerator GetEnumerator()
        {
            return new List<Sheet>(m_list).GetEnumerator();
        }
    }

    /// <summary>The sheet border: 1 cm inside the sheet's edges.</summary>
    public partial class Border
    {
        private readonly Sheet m_sheet;

        internal Border(Sheet sheet)
        {
            m_sheet = sheet;
        }

        public Box2d RangeBox
        {
            get { return new Box2d(new Point2d(1, 1), new Point2d(m_sheet.width - 1, m_sheet.height - 1)); }
        }
    }

    public partial class Box2d
    {
        internal Box2d(Point2d min, Point2d max)
        {
            MinPoint = min;
            MaxPoint = max;
        }

        public Point2d MinPoint { get; private set; }
        public Point2d MaxPoint { get; private set; }
    }

    public partial class DrawingNotes
    {
        public GeneralNotes GeneralNotes { get; } = new GeneralNotes();
    }

    /// <summary>The notes placed on a sheet.</summary>
    public partial class GeneralNotes : IEnumerable
    {
        private readonly List<GeneralNote> m_list = new List<GeneralNote>();

        public GeneralNote AddFitted(Point2d PlacementPoint, string FormattedText, object TextStyle)
        {
            GeneralNote note = new GeneralNote(PlacementPoint, (TextStyle)TextStyle) { FormattedText = FormattedText };
            m_list.Add(note);
            return note;
        }

        public int Count { get { return m_list.Count; } }

        public IEnumerator GetEnumerator()
        {
            return new List<GeneralNote>(m_list).GetEnumerator();
        }
    }

    public partial class GeneralNote
    {
        internal GeneralNote(Point2d position, TextStyle style)
        {
            Position = position;
            TextStyle = style;
        }

        public Point2d Position { get; private set; }
        public TextStyle TextStyle { get; private set; }
        public string FormattedText { get; set; }
        public double Rotation { get; set; }
        public Color Color { get; set; }
    }

    public partial class TextStyle
    {
        internal TextStyle(string name, StyleLocationEnum location)
        {
            Name = name;
            StyleLocation = location;
        }

        public string Name { get; private set; }
        public StyleLocationEnum StyleLocation { get; private set; }
    }

    /// <summary>1-based: the library's note text style, then the drawing's own.</summary>
    public partial class TextStyles
    {
        /// <summary>
        /// This stub always holds this fixed pair of styles, whatever the drawing, whereas the host
        /// fills the list from the drawing's standard and style library.
        /// </summary>
        private readonly List<TextStyle> m_list = new List<TextStyle>
        {
            new TextStyle("Note Text (ANSI)", StyleLocationEnum.kLibraryStyleLocation),
            new TextStyle("Label Text", StyleLocationEnum.kLocalStyleLocation),
        };

        public int Count { get { return m_list.Count; } }

        public TextStyle this[int Index]
        {
            get { return m_list[Index - 1]; }
        }
    }

    public partial class DrawingStylesManager
    {
        public TextStyles TextStyles { get; } = new TextStyles();
    }

    /// <summary>
    /// Prints a document. SubmitPrint records the job (printer, paper, copies, what is printed) in
    /// <see cref="SubmittedJobs"/>, the stand-in's print queue.
    /// </summary>
    public partial class PrintManager
    {
        private static readonly List<string> s_jobs = new List<string>();

        internal PrintManager(Document document)
        {
            Document = document;
            NumberOfCopies = 1;
            // Printer starts empty in this stub, so SubmitPrint throws until a caller sets one,
            // unlike the host, which starts from the printer it is currently set to.
            Printer = string.Empty;
        }

        internal Document Document { get; private set; }

        /// <summary>The jobs submitted so far, one line each.</summary>
        public static IList<string> SubmittedJobs
        {
            get { lock (s_jobs) return s_jobs.ToArray(); }
        }

        public string Printer { get; set; }
        public PaperSizeEnum PaperSize { get; set; }
        public double PaperHeight { get; set; }
        public double PaperWidth { get; set; }
        public int NumberOfCopies { get; set; }

        public void SubmitPrint()
        {
            if (string.IsNullOrEmpty(Printer))
                throw new InvalidOperationException("No printer.");
            string job = string.Format(CultureInfo.InvariantCulture, "{0}|{1}|{2}x{3}|{4}|{5}",
                Printer, Document.FullFileName, PaperWidth, PaperHeight, NumberOfCopies, Describe());
            lock (s_jobs)
                s_jobs.Add(job);
        }

        internal virtual string Describe()
        {
            return string.Empty;
        }
    }

    public partial class DrawingPrintManager : PrintManager
    {
        private readonly DrawingDocument m_drawing;
        private int m_from = 1, m_to = 1;

        internal DrawingPrintManager(DrawingDocument drawing)
            : base(drawing)
        {
            m_drawing = drawing;
            Scale = 1;
            ScaleMode = PrintScaleModeEnum.kPrintFullScale;
            PrintRange = PrintRangeEnum.kPrintAllSheets;
        }

        public bool AllColorsAsBlack { get; set; }
        public PrintColorModeEnum ColorMode { get; set; }
        public PrintOrientationEnum Orientation { get; set; }
        public PrintRangeEnum PrintRange { get; set; }
        public double Scale { get; set; }
        public PrintScaleModeEnum ScaleMode { get; set; }

        /// <summary>Throws for sheets the drawing doesn't have.</summary>
        public void SetSheetRange(int FromSheet, int ToSheet)
        {
            if (FromSheet < 1 || ToSheet > m_drawing.Sheets.Count || FromSheet > ToSheet)
                throw new ArgumentException("Bad sheet range.");
            m_from = FromSheet;
            m_to = ToSheet;
        }

        internal override string Describe()
        {
            List<string> parts = new List<string>();
            int from = 1, to = m_drawing.Sheets.Count;
            if (PrintRange == PrintRangeEnum.kPrintSheetRange)
            {
                from = m_from;
                to = m_to;
            }
            else if (PrintRange == PrintRangeEnum.kPrintCurrentSheet)
                from = to = m_drawing.Sheets.IndexOf(m_drawing.ActiveSheet);
            for (int i = from; i <= to; i++)
            {
                Sheet sheet = m_drawing.Sheets[i];
                List<string> notes = new List<string>();
                foreach (GeneralNote note in sheet.DrawingNotes.GeneralNotes)
                    notes.Add(note.FormattedText);
                parts.Add(sheet.Name + (notes.Count > 0 ? "[" + string.Join(";", notes.ToArray()) + "]" : string.Empty));
            }
            return string.Format(CultureInfo.InvariantCulture, "{0}|{1}|{2}|{3}|{4}",
                string.Join(",", parts.ToArray()), ScaleMode, Scale, Orientation, AllColorsAsBlack ? "black" : ColorMode.ToString());
        }
    }

    public partial class Document
    {
        private PrintManager m_printManager;

        public PrintManager PrintManager
        {
            get { return m_printManager ?? (m_printManager = CreatePrintManager()); }
        }

        internal virtual PrintManager CreatePrintManager()
        {
            return new PrintManager(this);
        }
    }

    public partial class DrawingDocument
    {
        public Sheets Sheets { get; private set; }
        public Sheet ActiveSheet { get { return Sheets.Active; } }
        public DrawingStylesManager StylesManager { get; } = new DrawingStylesManager();

        internal override void LoadModel(XmlElement root)
        {
            Sheets = new Sheets(root);
        }

        internal override PrintManager CreatePrintManager()
        {
            return new DrawingPrintManager(this);
        }
    }

    /// <summary>The printer a document was last set up for (model attribute Printer).</summary>
    public partial class ApprenticeDrawingPrintManager
    {
        internal ApprenticeDrawingPrintManager(string printer)
        {
            Printer = printer;
        }

        public string Printer { get; private set; }
    }

    public partial class ApprenticeServerDocument
    {
        public ApprenticeDrawingPrintManager PrintManager
        {
            get { return new ApprenticeDrawingPrintManager(m_xml.DocumentElement.GetAttribute("Printer")); }
        }
    }

    public partial class ApprenticeServerDrawingDocument : ApprenticeServerDocument
    {
        private Sheets m_sheets;

        public Sheets Sheets
        {
            get { return m_sheets ?? (m_sheets = new Sheets(m_xml.DocumentElement)); }
        }
    }
}
