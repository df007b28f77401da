/*
 * Turns Inventor drawing files into batch-plot pages and prints them. Pages reads each drawing
 * through the Apprentice server rather than the full application, and builds one Page per sheet
 * with its device, paper size and orientation. Print later reopens the file in the full Inventor
 * application and copies the page's settings into the drawing print manager. It can also write a
 * watermark and a stamp onto the active sheet as general notes, then submits the job and closes
 * the document. Print calls SetProjectFile first, so the matching project is active while the
 * drawing opens, and restores the earlier project at the end.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Inventor;
using Connectivity.Common.BatchPlot;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    /// <summary>
    /// Only drawing documents are handled: Pages returns an empty list and Print returns early for
    /// any other document type.
    /// </summary>
    public class InventorDrawingPrintHandler : InventorPrintHandler
    {
        public InventorDrawingPrintHandler()
            : base()
        {
        }

        #region IPrintHandler Members

        /// <summary>
        /// Every capability listed here is reported as supported; Send3DToWeb and any value not
        /// listed fall to the default branch and return false.
        /// </summary>
        public override bool Supports(PrintHandlerCapabilities cap)
        {
            switch(cap)
            {
                case PrintHandlerCapabilities.Sheets:
                case PrintHandlerCapabilities.SupportDefaultPrinter:
                case PrintHandlerCapabilities.SupportColor:
                case PrintHandlerCapabilities.SupportMonochrome:
                case PrintHandlerCapabilities.SupportScaleToFitWhenScaling:
                case PrintHandlerCapabilities.SupportArbitraryScale:
                case PrintHandlerCapabilities.SupportAuto:
                case PrintHandlerCapabilities.SupportLandscape:
                case PrintHandlerCapabilities.SupportPortrait:
                case PrintHandlerCapabilities.SupportWatermark:
                case PrintHandlerCapabilities.SupportStamp:
                    return true;
                case PrintHandlerCapabilities.Send3DToWeb:
                default:
                    return false;
            }
        }

        public override List<Page> Pages(FileInfo fi)
        {
            List<Page> pages = new List<Page>();

            // The Apprentice server reads sheet data without starting the full application; a
            // non-drawing file skips the loop and yields an empty list.
            ApprenticeServerDocument apprenticeDoc = InventorApprentice.Open(fi.FullName);

            if(apprenticeDoc.DocumentType == DocumentTypeEnum.kDrawingDocumentObject)
            {
                ApprenticeServerDrawingDocument drawingDoc = (ApprenticeServerDrawingDocument)apprenticeDoc;
                ApprenticeDrawingPrintManager printMgr = (ApprenticeDrawingPrintManager)drawingDoc.PrintManager;

                foreach (Sheet sheet in drawingDoc.Sheets)
                {
                    Page page = new Page(fi, sheet.Name);
                    // When the printer stored with the drawing is not installed on this machine,
                    // the page falls back to the default printer, so the paper-size lookup below
                    // has a real device to query.
                    if (!PrinterUtil.IsPrinterInstalled(printMgr.Printer))
                    {
                        page.Device = PrinterUtil.DefaultPrinter;
                    }
                    else
                    {
                        page.Device = printMgr.Printer;
                    }
                    double dHeight, dWidth;
                    dHeight = sheet.height;
                    dWidth = sheet.width;
                    // Sheet dimensions are in centimetres and become hundredths of an inch: ×10
                    // gives millimetres, /25.4 gives inches and ×100 gives hundredths. A 29.7 cm
                    // width becomes 297 / 25.4 × 100 ≈ 1169.
                    dWidth = dWidth * 10.0 / 25.4 * 100.0;
                    dHeight = dHeight * 10.0 / 25.4 * 100.0;
                    page.Size = new PaperSize(dWidth, dHeight);
                    // The computed size is replaced by a paper size the device offers. The
                    // comparer accepts a candidate when both sides are within 5 units (0.05 inch)
                    // of the sheet, either as given or turned by 90 degrees, so a 1169 × 827 sheet
                    // matches an 827 × 1169 paper.
                    page.Size = PrinterUtil.GetPrinterCompatiblePaperSize(page.Device, page.Size, delegate(PaperSize sizeA, PaperSize sizeB)
                    {
                        return (Math.Abs(sizeA.Width - sizeB.Width) < 5) && (Math.Abs(sizeA.Height - sizeB.Height) < 5) ||
                                (Math.Abs(sizeA.Width - sizeB.Height) < 5) && (Math.Abs(sizeA.Height - sizeB.Width) < 5);
                    });
                  
                    // Sheet orientation maps one to one onto the page setup; any other value
                    // leaves the page's orientation as it was.
                    switch (sheet.Orientation)
                    {
                        case PageOrientationTypeEnum.kDefaultPageOrientation:
                            page.Setup.Orientation = PageSetup.SetupOrientation.Auto;
                            break;
                        case PageOrientationTypeEnum.kLandscapePageOrientation:
                            page.Setup.Orientation = PageSetup.SetupOrientation.Landscape;
                            break;
                        case PageOrientationTypeEnum.kPortraitPageOrientation:
                            page.Setup.Orientation = PageSetup.SetupOrientation.Portrait;
                            break;
                    }
                    // These are the initial values that Print later reads back from Setup.
                    page.Setup.Scale = PageSetup.SetupScale.Custom;
                    page.Setup.Color = PageSetup.SetupColor.Color;
                    pages.Add(page);
                }
            }
            // The document is closed only when the Apprentice server reports a major version above
            // 11; the server itself is closed in both cases.
            if (InventorApprentice.SoftwareVersion.Major > 11)
            {
                apprenticeDoc.Close();
            }
            InventorApprentice.Close();
            return pages;
        }

        public override void Print(Page setup)
        {
			// Must run before the document opens, so that references resolve against the project
			// found for this file; it also stores the previous project that is restored at the
			// end.
			SetProjectFile(setup);
			
            // Printing uses the full application, not the Apprentice server, because notes have to
            // be added to the sheet.
            _Document doc = InventorApplication.Documents.Open(setup.File.FullName, true);

            if (doc.DocumentType != DocumentTypeEnum.kDrawingDocumentObject)
            {
                return;
            }

            DrawingDocument drawingDoc = (DrawingDocument)doc;
            DrawingPrintManager printMgr = (DrawingPrintManager)drawingDoc.PrintManager;

            // Inventor collections count from 1, so count tracks the position of the sheet whose
            // name matches the page. That sheet is activated and becomes the only sheet in the
            // print range; if no name matches, no sheet is activated and the range is not set.
            int count = 1;
            foreach (Sheet sheet in drawingDoc.Sheets)
            {
                if (sheet.Name == setup.Sheet)
                {
                    drawingDoc.Sheets[count].Activate();
                    printMgr.SetSheetRange(count, count);
                    break;
                }
                count++;
            }

            // Monochrome prints every colour as black, colour uses the palette mode, and any other
            // setting leaves colour to the printer's default mode.
            if (setup.Setup.Color == PageSetup.SetupColor.Monochrome)
            {
                printMgr.AllColorsAsBlack = true;
            }
            else if (setup.Setup.Color == PageSetup.SetupColor.Color)
            {
                printMgr.ColorMode = PrintColorModeEnum.kPrintColorPalette;
            }
            else
            {
                printMgr.ColorMode = PrintColorModeEnum.kPrintDefaultColorMode;
            }
            printMgr.PrintRange = PrintRangeEnum.kPrintSheetRange;
            printMgr.Printer = setup.Device;
            printMgr.NumberOfCopies = setup.Copies;
            printMgr.PaperSize = PaperSizeEnum.kPaperSizeCustom;
            // Page sizes are held in hundredths of an inch, while the print manager takes
            // centimetres: 1169 × 0.0254 ≈ 29.69.
            printMgr.PaperHeight = setup.Size.Height * 0.0254;
            printMgr.PaperWidth = setup.Size.Width * 0.0254;
            // Fit maps to best-fit scaling; every other scale setting passes the page's percentage
            // on as a custom scale.
            if (setup.Setup.Scale == PageSetup.SetupScale.Fit)
            {
                printMgr.ScaleMode = PrintScaleModeEnum.kPrintBestFitScale;
            }
            else
            {
                printMgr.Scale = setup.Setup.ScalePercentage;
                printMgr.ScaleMode = PrintScaleModeEnum.kPrintCustomScale;
            }
            switch (setup.Setup.Orientation)
            {
                case PageSetup.SetupOrientation.Auto:
                    printMgr.Orientation = PrintOrientationEnum.kDefaultOrientation;
                    break;
                case PageSetup.SetupOrientation.Landscape:
                    printMgr.Orientation = PrintOrientationEnum.kLandscapeOrientation;
                    break;
                case PageSetup.SetupOrientation.Portrait:
                    printMgr.Orientation = PrintOrientationEnum.kPortraitOrientation;
                    break;
            }

            // Read after the scale mode is set, so it reflects the page setup; it decides both how
            // note text is sized and which rectangle the notes are placed in.
            bool needFitPrint = printMgr.ScaleMode == PrintScaleModeEnum.kPrintBestFitScale;
            double boardWidth = drawingDoc.ActiveSheet.width;
            double boardHeight = drawingDoc.ActiveSheet.height;
            double paperWidth = 1.0;
            double paperHeight = 1.0;
            double ratio = 1.0;
            Point2d boardTopLeft = null;
            Point2d boardBottomRight = null;
            // The printable rectangle is needed only when a watermark or stamp is requested;
            // otherwise both corner points stay null.
            if (setup.Watermark.Enabled || setup.Stamp.Enabled)
            {
                // Paper size goes from hundredths of an inch to centimetres (×25.4 / 1000) and is
                // divided by the print manager's scale, giving the sheet area that one sheet of
                // paper covers.
                paperWidth = setup.Size.Width * 25.4 / 1000 / printMgr.Scale;
                paperHeight = setup.Size.Height * 25.4 / 1000 / printMgr.Scale;

                // Width and height are swapped without a temporary variable, so that landscape
                // leaves the width as the longer side and any other orientation leaves the height
                // as the longer side.
                if (setup.Setup.Orientation == PageSetup.SetupOrientation.Landscape)
                {
                    if (paperWidth < paperHeight)
                    {
                        paperWidth += paperHeight;
                        paperHeight = paperWidth - paperHeight;
                        paperWidth -= paperHeight;
                    }
                }
                else
                {
                    if (paperWidth > paperHeight)
                    {
                        paperWidth += paperHeight;
                        paperHeight = paperWidth - paperHeight;
                        paperWidth -= paperHeight;
                    }
                }
                // ratio is the smaller of the two paper-to-sheet ratios; it is used later to
                // enlarge note text when the sheet is shrunk to fit.
                double ratioWidth = paperWidth / boardWidth;
                double ratioHeight = paperHeight / boardHeight;
                ratio = ratioWidth > ratioHeight ? ratioHeight : ratioWidth;

                // The corners bound the paper-sized area centred on the sheet, inset by 1 on each
                // side. For a sheet 42 wide and ratioWidth 0.5, x runs from 42 × 0.5 / 2 + 1 =
                // 11.5 to 42 × 1.5 / 2 − 1 = 30.5.
                double topLeftX = boardWidth * (1 - ratioWidth) / 2 + 1;
                double topLeftY = boardHeight * (1 - ratioHeight) / 2 + 1;

                double bottomRightX = boardWidth * (1 + ratioWidth) / 2 - 1;
                double bottomRightY = boardHeight * (1 + ratioHeight) / 2 - 1;

                // With a custom scale the centred area is used; with best fit the whole sheet is
                // printed, so the corners come from the sheet border's range box instead.
                if (!needFitPrint)
                {
                    boardTopLeft = InventorApplication.TransientGeometry.CreatePoint2d(topLeftX, topLeftY);
                    boardBottomRight = InventorApplication.TransientGeometry.CreatePoint2d(bottomRightX, bottomRightY);
                }
                else
                {
                    boardTopLeft = drawingDoc.ActiveSheet.Border.RangeBox.MinPoint;
                    boardBottomRight = drawingDoc.ActiveSheet.Border.RangeBox.MaxPoint;
                }
            }

            if (setup.Watermark.Enabled)
            {
                double size = 1.0;
                // Text heights are in centimetres: small, and any unlisted size, is 0.254 (0.1
                // inch), medium is 0.508 and large is 0.762.
                switch (setup.Watermark.Size)
                {
                    case Watermark.WatermarkSize.Medium:
                        size = .508;
                        break;
                    case Watermark.WatermarkSize.Large:
                        size = .762;
                        break;
                    default:
                        size = .254;
                        break;
                }
                // When fitting, the sheet shrinks on paper by about ratio, so dividing by it keeps
                // the printed text near its nominal height; a ratio of 0.5 turns 0.254 into 0.508.
                if (needFitPrint)
                {
                    size /= ratio;
                }
                string formatedStr = setup.Watermark.Text;
                double markLength = CalcTextLength(formatedStr, size);

                // The watermark is always checked against the available width; with best fit the
                // limit is the whole sheet, otherwise it is the paper area.
                if (needFitPrint)
                {
                    ShrinkTextLength(ref formatedStr, size, boardHeight, boardWidth, ref markLength, true);
                }
                else
                {
                    ShrinkTextLength(ref formatedStr, size, paperHeight, paperWidth, ref markLength, true);
                }

                bool isDiagonal = setup.Watermark.Location == Watermark.WatermarkLocation.Diagonal;
                bool isLandscape = setup.Watermark.Orientation == Watermark.WatermarkOrientation.Landscape;
                Point2d textBasePoint = null;
                if (isDiagonal)
                {
                    if (isLandscape)
                    {
                        // The base point sits back from the sheet centre by half the text length,
                        // along a line whose slope is Math.Atan(height / width). diagX² × (1 +
                        // slope²) equals markLength² / 4, and diagY is diagX times that slope. The
                        // same value becomes the note's rotation below.
                        double diagX = Math.Sqrt(markLength * markLength / 4 / (1 + Math.Atan(boardHeight / boardWidth) * Math.Atan(boardHeight / boardWidth)));
                        double diagY = diagX * Math.Atan(boardHeight / boardWidth);
                        textBasePoint = InventorApplication.TransientGeometry.CreatePoint2d(boardWidth / 2 - diagX, boardHeight / 2 - diagY);
                    }
                    else
                    {
                        // A diagonal watermark that is not landscape stays unrotated, centred
                        // horizontally at mid-height.
                        textBasePoint = InventorApplication.TransientGeometry.CreatePoint2d(boardWidth / 2 - markLength / 2, boardHeight / 2);
                    }
                }
                else
                {
                    // Other locations centre the text horizontally and set its base one text
                    // height from the top-left corner's y.
                    textBasePoint = InventorApplication.TransientGeometry.CreatePoint2d(boardWidth / 2 - markLength / 2, boardTopLeft.Y + size);
                }

                GeneralNote wartermarkDrawingNote = CreateDrawingNote(drawingDoc, textBasePoint);
                // Font and size are applied through a StyleOverride in the formatted text, so they
                // do not depend on the text style that CreateDrawingNote picks.
                wartermarkDrawingNote.FormattedText = string.Format("<StyleOverride Font='{0}' Bold='True' FontSize='{1}'>{2}</StyleOverride>", setup.Watermark.Font, size, formatedStr);
                if (isDiagonal && isLandscape == true)
                {
                    wartermarkDrawingNote.Rotation = Math.Atan(boardHeight / boardWidth);
                }
                else
                {
                    wartermarkDrawingNote.Rotation = 0.0;
                }
                // The note takes the watermark's RGB colour with an opacity of 0.5.
                wartermarkDrawingNote.Color = InventorApplication.TransientObjects.CreateColor(setup.Watermark.Color.R, setup.Watermark.Color.G, setup.Watermark.Color.B, .5);
            }

            if (setup.Stamp.Enabled)
            {
                double x = 0.0;
                double y = 0.0;
                double rotation = 0.0;
                double size = 1.0;
                string formatedStr = PrinterUtil.GetFormattedStamp(setup);

                // Stamps default to medium (0.508), whereas the watermark defaults to small.
                switch (setup.Stamp.Size)
                {
                    case Stamp.StampSize.Small:
                        size = .254;
                        break;
                    case Stamp.StampSize.Large:
                        size = .762;
                        break;
                    default:
                        size = .508;
                        break;
                }
                if (needFitPrint)
                {
                    size /= ratio;
                }

                double markLength = CalcTextLength(formatedStr, size);
                bool isLandscape = setup.Stamp.Orientation == Stamp.StampOrientation.Landscape;
                if (needFitPrint)
                {
                    // Unlike the watermark, the stamp is checked against the width only when it is
                    // landscape, and against the height when it runs vertically.
                    ShrinkTextLength(ref formatedStr, size, boardHeight, boardWidth, ref markLength, isLandscape);
                }
                else
                {
                    ShrinkTextLength(ref formatedStr, size, paperHeight, paperWidth, ref markLength, isLandscape);
                }

                // Landscape stamps are horizontal. Right-hand positions move left by the text
                // length so the text ends at the right edge, and bottom positions sit 1.2 text
                // heights (one line plus spacing) from the bottom-right y.
                if (isLandscape)
                {
                    // Location: xTopLeft yTopLeft xBottomRight yBottomRight => point1, point2, point3, point4
                    if (setup.Stamp.Location == Stamp.StampLocation.TopLeft)
                    {
                        x = boardTopLeft.X;
                        y = boardTopLeft.Y;
                    }
                    else if (setup.Stamp.Location == Stamp.StampLocation.TopRight)
                    {
                        x = boardBottomRight.X - markLength;
                        y = boardTopLeft.Y;
                    }
                    else if (setup.Stamp.Location == Stamp.StampLocation.BottomRight)
                    {
                        x = boardBottomRight.X - markLength;
                        y = boardBottomRight.Y + size * 1.2;
                    }
                    else
                    {
                        x = boardTopLeft.X;
                        y = boardBottomRight.Y + size * 1.2;
                    }
                }
                else
                {
                    // Location: xTopLeft yBottomRight xBottomRight yTopLeft => point1, point2, point3, point4
                    if (setup.Stamp.Location == Stamp.StampLocation.TopLeft)
                    {
                        // Portrait stamps are turned a quarter turn. Left positions step back one
                        // spaced line (1.2 × size) in x, and bottom positions shift by the text
                        // length in y.
                        x = boardTopLeft.X - size * 1.2;
                        y = boardTopLeft.Y;
                    }
                    else if (setup.Stamp.Location == Stamp.StampLocation.TopRight)
                    {
                        x = boardBottomRight.X;
                        y = boardTopLeft.Y;
                    }
                    else if (setup.Stamp.Location == Stamp.StampLocation.BottomRight)
                    {
                        x = boardBottomRight.X;
                        y = boardBottomRight.Y - markLength;
                    }
                    else
                    {
                        x = boardTopLeft.X - size * 1.2;
                        y = boardBottomRight.Y - markLength;
                    }
                    // Math.Acos(0.0) is π/2, a 90-degree rotation in radians.
                    rotation = Math.Acos(0.0);
                }

                Point2d basePoint = InventorApplication.TransientGeometry.CreatePoint2d(x, y);
                GeneralNote stampDrawingNote = CreateDrawingNote(drawingDoc, basePoint);
                stampDrawingNote.FormattedText = string.Format("<StyleOverride Font='{0}' Bold='False' FontSize='{1}'>{2}</StyleOverride>", setup.Stamp.Font, size.ToString(), formatedStr);

                stampDrawingNote.Rotation = rotation;
                stampDrawingNote.Color = InventorApplication.TransientObjects.CreateColor(setup.Stamp.Color.R, setup.Stamp.Color.G, setup.Stamp.Color.B, .5);
            }

            // The notes added above are in the document when the job is submitted, so they appear
            // in the printed output.
            printMgr.SubmitPrint();

            // Add it for close the document
            (InventorApplication.ActiveDocument as global::Inventor.Document).Close(true);

            // SetProjectFile sets this only when it found a project for the page; otherwise the
            // current project stays unchanged.
            if (m_previousProjectFile != null)
            {
                InventorApplication.FileLocations.FileLocationsFile = m_previousProjectFile;
            }
        }

        /// <summary>
        /// Adds an empty fitted general note at point, using the first text style stored in the
        /// library location. If reading a style throws, the search stops and that style is used; if
        /// no library style exists, the last style checked is used. Index 1 is read first, so the
        /// drawing needs at least one text style.
        /// </summary>
        private GeneralNote CreateDrawingNote(DrawingDocument drawingDoc, Point2d point)
        {
            GeneralNote drawingNote = null;
            TextStyle textStyle = drawingDoc.StylesManager.TextStyles[1];
            for (int i = 1; i <= drawingDoc.StylesManager.TextStyles.Count; ++i)
            {
                textStyle = drawingDoc.StylesManager.TextStyles[i];
                try
                {
                    if (textStyle.StyleLocation == StyleLocationEnum.kLibraryStyleLocation)
                    {
                        drawingNote = drawingDoc.ActiveSheet.DrawingNotes.GeneralNotes.AddFitted(point, string.Empty, textStyle);
                        return drawingNote;
                    }
                }
                catch
                {
                    break;
                }
            }
            drawingNote = drawingDoc.ActiveSheet.DrawingNotes.GeneralNotes.AddFitted(point, string.Empty, textStyle);
            return drawingNote;
        }

        /// <summary>
        /// Estimates rendered length from the characters: each character above 0x3220 counts as 1.1
        /// × fontSize and every other as 0.65 × fontSize. "AB" at 0.254 gives 2 × 0.1651 = 0.3302,
        /// and an empty string gives 0.
        /// </summary>
        private double CalcTextLength(string str, double fontSize)
        {
            double textLength = 0.0;
            foreach (char oneChar in str)
            {
                // Multi-byte
                if (oneChar > 0x3220)
                {
                    textLength = textLength + fontSize * 1.1;
                }
                else
                {
                    textLength = textLength + fontSize * 0.65;
                }
            }
            return textLength;
        }

        /// <summary>
        /// Cuts text to three quarters of its length, recomputing its estimated length each pass,
        /// until it fits the width (ifHorizantal true) or the height. Lengths go 10, 7, 5, 3, 2; a
        /// cut that would leave one character ends the loop instead, so the text may still exceed
        /// the limit.
        /// </summary>
        private void ShrinkTextLength(ref string text, double size, double height, double width, ref double textLength, bool ifHorizantal)
        {
            double maxPaperLength = ifHorizantal ? width : height;
            while (textLength > maxPaperLength)
            {
                int newStr = text.Length * 3 / 4 > 1 ? text.Length * 3 / 4 : 1;
                if (newStr == 1)
                {
                    return;
                }
                else
                {
                    text = text.Substring(0, newStr);
                    textLength = CalcTextLength(text, size);
                }
            }
        }
        #endregion
    }
}
