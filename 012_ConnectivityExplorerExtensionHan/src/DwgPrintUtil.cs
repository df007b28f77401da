/*
 * Prepares drawing files for batch plotting. GetLayouts reads each layout of a drawing and turns
 * it into a Page with a device, a paper size, an orientation and a scale. ApplyPlotSettings takes
 * such a Page and reopens the drawing. It computes a plot window from the extents, the sheet size
 * and the scale, and adds corner points plus optional watermark and stamp text. It then saves the
 * result under a new name and returns that file. Text styles come from AddTextStyle, which looks
 * up font files in a dictionary built once from the registry. The static constructor starts
 * RuntimeSystem before any member runs and stops it on application exit.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Windows.Forms;

using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

using Connectivity.Common.BatchPlot;
using Connectivity.Explorer.Framework;
using Microsoft.Win32;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
    internal class DwgPrintUtil
    {
        /// <summary>
        /// Maps lowercase font names to their registry data string. InitialSystemFontsDictionary
        /// fills it once, through SystemFontsDictionary, and all calls share it.
        /// </summary>
        private static Dictionary<string, string> m_systemFontsDic = new Dictionary<string, string>();

        /// <summary>
        /// Runs once before the first use of any static member, so RuntimeSystem is initialized
        /// before any Database below is created; the value 1033 is passed as given. The
        /// ApplicationExit subscription pairs this with Terminate in OnExitClickHandler.
        /// </summary>
        static DwgPrintUtil()
        {
            RuntimeSystem.Initialize(new CreateHostApp(), 1033);
            ExplorerApp.Application.ApplicationExit += OnExitClickHandler;
        }

        /// <summary>
        /// Ends the runtime started in the static constructor when the explorer application exits.
        /// </summary>
        private static void OnExitClickHandler(object sender, EventArgs e)
        {
            RuntimeSystem.Terminate();
        }

        /// <summary>
        /// Apply plotting setting
        /// </summary>
        /// <param name="setup">setup</param>
        /// <returns>FileInfo</returns>
        public static FileInfo ApplyPlotSettings(Page setup)
        {
            // Database(false, true) creates an empty side database with no document; ReadDwgFile
            // then fills it from setup.File. FileShare.ReadWrite lets the file stay open
            // elsewhere, and the source file itself is never overwritten because the result is
            // saved under a new name.
            Database db2 = new Database(false, true);
            db2.ReadDwgFile(setup.File.FullName, FileShare.ReadWrite, false, String.Empty);

            using (Transaction transaction = db2.TransactionManager.StartTransaction())
            {
                DBObject dbObject = null;
                DBObject layoutObject = null;
                BlockTable bt = null;
                BlockTableRecord ms = null;
                Layout layout = null;
                DBText watermarkText = null;
                DBText stampText = null;

                DBPoint pt1 = null, pt2 = null;
                try
                {
                    dbObject = transaction.GetObject(db2.LayoutDictionaryId, OpenMode.ForRead);
                    if (dbObject is DBDictionary)
                    {
                        DBDictionary bdNames = (DBDictionary)dbObject;
                        // Walks the layout dictionary and stops at the entry whose name equals
                        // setup.Sheet. When no name matches, the last Layout visited stays
                        // selected.
                        foreach (DBDictionaryEntry item in bdNames)
                        {
                            layoutObject = transaction.GetObject(item.Value, OpenMode.ForRead);
                            if (layoutObject is Layout)
                            {
                                layout = (Layout)layoutObject;
                                if (layout.LayoutName == setup.Sheet)
                                    break;
                            }
                        }
                    }

                    // The block table is needed only to look up the model space record for the
                    // check below. ms is the selected layout's own block record, so every entity
                    // added later lands on that layout, whether it is model space or paper space.
                    bt = (BlockTable)transaction.GetObject(db2.BlockTableId, OpenMode.ForWrite);
                    ms = (BlockTableRecord)transaction.GetObject(layout.BlockTableRecordId, OpenMode.ForWrite);

                    // isFirstUnitMm is true exactly when the layout's paper units are inches. In
                    // that case the 25.4 factor below is skipped and the small text heights 0.1 to
                    // 0.3 are used; otherwise sizes are converted to millimetres.
                    bool isFirstUnitMm = layout.PlotPaperUnits == PlotPaperUnit.Inches;
                    // For model space the drawing extents Extmin/Extmax define the plot area and
                    // origin; for paper space the layout's own Extents do.
                    bool isLayoutModelspace = layout.BlockTableRecordId == bt[BlockTableRecord.ModelSpace];
                    // Fit means the whole plot area is scaled onto the sheet, so the computed
                    // window is not used and text heights are instead divided by scaleRatio.
                    bool isWindownotScaled = setup.Setup.Scale == PageSetup.SetupScale.Fit;

                    double plotAreaXAxis = 0, plotAreaYAxis = 0;

                    if (isLayoutModelspace)
                    {
                        //use Database Extents                        
                        plotAreaXAxis = db2.Extmax.X - db2.Extmin.X;
                        plotAreaYAxis = db2.Extmax.Y - db2.Extmin.Y;
                    }
                    else
                    {
                        //use Layout Extents
                        plotAreaXAxis = layout.Extents.MaxPoint.X - layout.Extents.MinPoint.X;
                        plotAreaYAxis = layout.Extents.MaxPoint.Y - layout.Extents.MinPoint.Y;
                    }


                    // Size is taken as hundredths of an inch, as GetLayouts produces it. It is
                    // divided by 100 and, unless Fit, by ScalePercentage, then multiplied by 25.4
                    // for millimetre layouts. Example: width 1169, Fit, millimetre layout gives
                    // 11.69 * 25.4 = 296.93; the same sheet with ScalePercentage 2 and no Fit
                    // gives 148.46.
                    double scaleValue = setup.Setup.ScalePercentage;

                    // deliver scaled sheet size
                    double scaledSheetWidth = (setup.Size.Width) / 100 / (isWindownotScaled ? 1 : scaleValue) * (isFirstUnitMm ? 1 : 25.4);
                    double scaledSheetHeight = (setup.Size.Height) / 100 / (isWindownotScaled ? 1 : scaleValue) * (isFirstUnitMm ? 1 : 25.4);

                    //Switch if Sheet Height is set wider than Width
                    if (setup.Setup.Orientation == PageSetup.SetupOrientation.Landscape && scaledSheetWidth < scaledSheetHeight)
                    {
                        // Swaps width and height without a temporary through sum and differences.
                        // Example: width 210, height 297 gives width 507, then height 507 - 297 =
                        // 210, then width 507 - 210 = 297. A landscape sheet therefore always ends
                        // with width >= height.
                        scaledSheetWidth = scaledSheetWidth + scaledSheetHeight;
                        scaledSheetHeight = scaledSheetWidth - scaledSheetHeight;
                        scaledSheetWidth = scaledSheetWidth - scaledSheetHeight;
                    }
                    else if (setup.Setup.Orientation != PageSetup.SetupOrientation.Landscape && scaledSheetWidth > scaledSheetHeight)
                    {
                        // Same swap for portrait (any orientation other than Landscape), so the
                        // result has height >= width.
                        scaledSheetWidth = scaledSheetWidth + scaledSheetHeight;
                        scaledSheetHeight = scaledSheetWidth - scaledSheetHeight;
                        scaledSheetWidth = scaledSheetWidth - scaledSheetHeight;
                    }

                    // divX and divY are sheet length per drawing unit along each axis; an empty
                    // plot area (zero extent) makes them infinite.
                    double divX = scaledSheetWidth / plotAreaXAxis;
                    double divY = scaledSheetHeight / plotAreaYAxis;
                    // scaleRatio is the smaller of the two, the factor at which the whole plot
                    // area still fits on the sheet. Example: sheet 297 by 210 over a plot area 400
                    // by 200 gives divX 0.7425 and divY 1.05, so scaleRatio is 0.7425.
                    double scaleRatio = divX > divY ? divY : divX;

                    double originPointX = 0;
                    double originPointY = 0;

                    // The origin is the lower left corner of the same plot area that supplied
                    // plotAreaXAxis/YAxis, so the window below is expressed in drawing
                    // coordinates.
                    if (!isLayoutModelspace)
                    {
                        //Get layout origin
                        originPointX = layout.Extents.MinPoint.X;
                        originPointY = layout.Extents.MinPoint.Y;
                    }
                    else
                    {
                        originPointX = db2.Extmin.X;
                        originPointY = db2.Extmin.Y;
                    }

                    // Builds a window of sheet size centred on the plot area: centre = plotArea /
                    // 2 + origin, half span = plotArea * div / 2. The "rightTop" values are the
                    // lower corner and the "leftBottom" values the upper one. Example: X axis 400,
                    // divX 0.7425 gives 51.5 and 348.5, a span of 297. In model space the origin
                    // is Extmin.
                    double rightTopPointX = plotAreaXAxis / 2 * (1 - divX) + originPointX;
                    double rightTopPointY = plotAreaYAxis / 2 * (1 - divY) + originPointY;

                    double leftBottomPointX = plotAreaXAxis / 2 * (1 + divX) + originPointX;
                    double leftBottomPointY = plotAreaYAxis / 2 * (1 + divY) + originPointY;

                    Point3d minPoint;
                    Point3d maxPoint;

                    // Outside Fit the window is the sheet-sized rectangle centred on the plot
                    // area; under Fit it is simply the full extents. minPoint and maxPoint are
                    // used from here on for all text placement.
                    if (!isWindownotScaled)
                    {
                        //Make pt1 and pt2 which represent window points
                        minPoint = new Point3d(rightTopPointX, rightTopPointY, 0);
                        maxPoint = new Point3d(leftBottomPointX, leftBottomPointY, 0);
                    }
                    else
                    {
                        //Default Points
                        minPoint = isLayoutModelspace ? db2.Extmin : layout.Extents.MinPoint;
                        maxPoint = isLayoutModelspace ? db2.Extmax : layout.Extents.MaxPoint;
                    }

                    // Two point entities are added to the layout at the window corners, inside the
                    // same transaction as the text.
                    pt1 = new DBPoint(minPoint);
                    pt2 = new DBPoint(maxPoint);
                    ms.AppendEntity(pt1);
                    transaction.AddNewlyCreatedDBObject(pt1, true);
                    ms.AppendEntity(pt2);
                    transaction.AddNewlyCreatedDBObject(pt2, true);

                    #region Watermark

                    // The watermark is built at the origin, measured, trimmed to fit, and only
                    // then moved to its final position.
                    if (setup.Watermark.Enabled)
                    {
                        bool isLocationCenter = setup.Watermark.Location == Watermark.WatermarkLocation.Center;
                        bool isDiagonalWatermark = setup.Watermark.Orientation == Watermark.WatermarkOrientation.Diagonal;
                        // AddTextStyle returns a default ObjectId when it fails (for example for a
                        // font not found in the registry), in which case IsValid is false and the
                        // text keeps its default style.
                        ObjectId watermarkTextStyle = AddTextStyle(db2, "TextStyleForWatermark", setup.Watermark.Font);

                        watermarkText = new DBText();
                        if (watermarkTextStyle.IsValid)
                        {
                            watermarkText.TextStyle = watermarkTextStyle;
                        }

                        // SetFromStyle copies the style's settings onto the text before the
                        // string, height and other properties are set.
                        watermarkText.SetFromStyle();
                        watermarkText.TextString = setup.Watermark.Text;

                        // Heights are 0.1, 0.2 and 0.3 in inch layouts and the same values in
                        // millimetres (times 25.4) otherwise; any unlisted size falls back to
                        // Small.
                        switch (setup.Watermark.Size)
                        {
                            case Watermark.WatermarkSize.Small:
                            default:
                                watermarkText.Height = isFirstUnitMm ? 0.1 : 2.54;
                                break;
                            case Watermark.WatermarkSize.Medium:
                                watermarkText.Height = isFirstUnitMm ? 0.2 : 5.08;
                                break;
                            case Watermark.WatermarkSize.Large:
                                watermarkText.Height = isFirstUnitMm ? 0.3 : 7.62;
                                break;
                        }

                        //Resize when it is not scaled
                        if (isWindownotScaled)
                        {
                            // Under Fit the height is in sheet units, and dividing by scaleRatio
                            // turns it into drawing units. Example: 2.54 with scaleRatio 0.7425
                            // becomes about 3.42, so it prints at 2.54.
                            watermarkText.Height = watermarkText.Height / scaleRatio;
                        }

                        watermarkText.Color = Color.FromColor(setup.Watermark.Color);
                        watermarkText.LineWeight = LineWeight.LineWeight050;

                        //Place the Watermark Text at the origin point first
                        watermarkText.Position = new Point3d(0, 0, 0);

                        // A diagonal watermark is rotated by Atan of the plot area height over
                        // width, in radians.
                        if (isDiagonalWatermark)
                        {
                            watermarkText.Rotation = Math.Atan(plotAreaYAxis / plotAreaXAxis);
                        }
                        else
                        {
                            watermarkText.Rotation = 0;
                        }

                        // The text is appended before measuring, so that CalcTextLength reads the
                        // extents of the rotated text.
                        ms.AppendEntity(watermarkText);
                        transaction.AddNewlyCreatedDBObject(watermarkText, true);

                        // For diagonal text this is the diagonal of the axis-aligned extents box,
                        // otherwise its width.
                        double textLength = CalcTextLength(watermarkText, isDiagonalWatermark, true);

                        double sheetLength = 0;

                        double windowWidth = plotAreaXAxis;
                        double windowLength = plotAreaYAxis;

                        // Under Fit the available room is the full plot area; otherwise it is the
                        // window span, which equals the sheet in drawing units.
                        if (!isWindownotScaled)
                        {
                            windowWidth = maxPoint.X - minPoint.X;
                            windowLength = maxPoint.Y - minPoint.Y;
                        }

                        // A diagonal watermark may use 90 percent of the window diagonal. Example:
                        // window 300 by 400 has diagonal 500, so sheetLength is 450; a horizontal
                        // one may use the full width.
                        sheetLength = isDiagonalWatermark ? Math.Sqrt(windowWidth * windowWidth + windowLength * windowLength) * 9 / 10 : windowWidth;

                        // Trims characters from the end of the watermark until its measured length
                        // fits sheetLength; textLength returns updated for the placement below.
                        ShrinkTextLength(ref watermarkText, sheetLength, ref textLength, isDiagonalWatermark, true);

                        // Half the window size, added to minPoint to reach the window centre.
                        double originOfX = (windowWidth) / 2;
                        double originOfY = (windowLength) / 2;

                        if (isLocationCenter)
                        {
                            //Set position for center
                            if (isDiagonalWatermark)
                            {
                                // With a the rotation value Atan(Y/X), incidentDist is (textLength
                                // / 2) / sqrt(1 + a * a) and xIncidentDist is incidentDist * a.
                                // The text start is moved left and down by these from the window
                                // centre. Example: plot area 400 by 200 gives a about 0.4636;
                                // textLength 100 gives 45.36 and 21.03.
                                double incidentDist = Math.Sqrt(textLength * textLength / 4 / (1 + Math.Atan(plotAreaYAxis / plotAreaXAxis) * Math.Atan(plotAreaYAxis / plotAreaXAxis)));
                                double xIncidentDist = incidentDist * Math.Atan(plotAreaYAxis / plotAreaXAxis);

                                watermarkText.Position = new Point3d(minPoint.X + originOfX - incidentDist, minPoint.Y + originOfY - xIncidentDist, 0);
                            }
                            else
                            {
                                // Horizontal centred text starts half its length left of the
                                // window centre, with its baseline one text height above the
                                // centre.
                                watermarkText.Position = new Point3d(minPoint.X + originOfX - textLength / 2, minPoint.Y + originOfY + watermarkText.Height, 0);
                            }
                        }
                        else
                        {
                            // A watermark that is not centred is centred horizontally and sits one
                            // extents height above the bottom edge of the window.
                            watermarkText.Position = new Point3d(minPoint.X + originOfX - textLength / 2, minPoint.Y + watermarkText.GeometricExtents.MaxPoint.Y - watermarkText.GeometricExtents.MinPoint.Y, 0);
                        }
                    }

                    #endregion

                    #region Stamp

                    // The stamp follows the same steps as the watermark: build at the origin,
                    // measure, trim, then place by corner.
                    if (setup.Stamp.Enabled)
                    {
                        // PrinterUtil.GetFormattedStamp builds the stamp string from the Page
                        // settings.
                        string stampString = PrinterUtil.GetFormattedStamp(setup);
                        ObjectId stampTextStyle = AddTextStyle(db2, "TextStyleForStamp", setup.Stamp.Font);
                        stampText = new DBText();
                        stampText.TextString = stampString;
                        stampText.Color = Color.FromColor(setup.Stamp.Color);
                        if (stampTextStyle.IsValid)
                        {
                            stampText.TextStyle = stampTextStyle;
                        }
                        stampText.SetFromStyle();
                        stampText.LineWeight = LineWeight.LineWeight005;

                        // Unlike the watermark, any size other than Small or Medium falls back to
                        // the Large height.
                        switch (setup.Stamp.Size)
                        {
                            case Stamp.StampSize.Small:
                                stampText.Height = isFirstUnitMm ? 0.1 : 2.54;
                                break;
                            case Stamp.StampSize.Medium:
                                stampText.Height = isFirstUnitMm ? 0.2 : 5.08;
                                break;
                            default:
                                stampText.Height = isFirstUnitMm ? 0.3 : 7.62;
                                break;
                        }

                        //Resize when it is not scaled
                        if (isWindownotScaled)
                        {
                            // Converts the sheet-unit height to drawing units under Fit, as for
                            // the watermark.
                            stampText.Height = stampText.Height / scaleRatio;
                        }


                        bool isStampOrientHor = setup.Stamp.Orientation == Stamp.StampOrientation.Horizontal;

                        //Begin
                        stampText.Position = new Point3d(0, 0, 0);
                        if (isStampOrientHor)
                        {
                            stampText.Rotation = 0;
                        }
                        else
                        {
                            // Math.Acos(0) is pi/2, so a non-horizontal stamp is rotated 90
                            // degrees and runs upward from its position.
                            stampText.Rotation = Math.Acos(0);
                        }

                        ms.AppendEntity(stampText);
                        transaction.AddNewlyCreatedDBObject(stampText, true);

                        // A horizontal stamp is measured by width and a vertical one by height,
                        // matching the window side it must fit along in sheetlength.
                        double sttextlength = CalcTextLength(stampText, false, isStampOrientHor);

                        double sheetlength = 0;

                        double winWidth = plotAreaXAxis;
                        double winLength = plotAreaYAxis;

                        if (!isWindownotScaled)
                        {
                            winWidth = maxPoint.X - minPoint.X;
                            winLength = maxPoint.Y - minPoint.Y;
                        }

                        sheetlength = isStampOrientHor ? winWidth : winLength;

                        ShrinkTextLength(ref stampText, sheetlength, ref sttextlength, false, isStampOrientHor);

                        // The margin from the window edges grows with text height, using a smaller
                        // multiplier for larger sizes. Example: Small in a millimetre layout
                        // without Fit is 2.54 * 3.5 = 8.89, Medium 5.08 * 2.1 = 10.668, Large 7.62
                        // * 1.6 = 12.192.
                        double offsetXYCoeff = 0;

                        switch (setup.Stamp.Size)
                        {
                            case Stamp.StampSize.Small:
                                offsetXYCoeff = stampText.Height * 3.5; //Reasonable Scale Factor
                                break;
                            case Stamp.StampSize.Medium:
                                offsetXYCoeff = stampText.Height * 2.1;
                                break;
                            default:
                                offsetXYCoeff = stampText.Height * 1.6;
                                break;
                        }

                        // leftBottomPointX and rightTopPointY are reused here as the stamp's X and
                        // Y. Horizontal right-hand corners move left by the text length plus the
                        // margin, and top corners move down by the margin. Any location that is
                        // not BottomLeft, BottomRight or TopRight is placed at the top left.
                        if (isStampOrientHor)
                        {
                            if (setup.Stamp.Location == Stamp.StampLocation.BottomLeft)
                            {
                                leftBottomPointX = minPoint.X + offsetXYCoeff;
                                rightTopPointY = minPoint.Y + offsetXYCoeff;
                            }
                            else if (setup.Stamp.Location == Stamp.StampLocation.BottomRight)
                            {
                                leftBottomPointX = maxPoint.X - sttextlength - offsetXYCoeff;
                                rightTopPointY = minPoint.Y + offsetXYCoeff;
                            }
                            else if (setup.Stamp.Location == Stamp.StampLocation.TopRight)
                            {
                                leftBottomPointX = maxPoint.X - sttextlength - offsetXYCoeff;
                                rightTopPointY = maxPoint.Y - offsetXYCoeff;
                            }
                            else
                            {
                                leftBottomPointX = minPoint.X + offsetXYCoeff;
                                rightTopPointY = maxPoint.Y - offsetXYCoeff;
                            }
                        }
                        else
                        {
                            // Vertical text grows upward from its position, so top corners move
                            // down by the text length instead of the margin, and right corners
                            // move left by the margin only.
                            if (setup.Stamp.Location == Stamp.StampLocation.BottomLeft)
                            {
                                leftBottomPointX = minPoint.X + offsetXYCoeff;
                                rightTopPointY = minPoint.Y + offsetXYCoeff;
                            }
                            else if (setup.Stamp.Location == Stamp.StampLocation.BottomRight)
                            {
                                leftBottomPointX = maxPoint.X - offsetXYCoeff;
                                rightTopPointY = minPoint.Y + offsetXYCoeff;
                            }
                            else if (setup.Stamp.Location == Stamp.StampLocation.TopRight)
                            {
                                leftBottomPointX = maxPoint.X - offsetXYCoeff;
                                rightTopPointY = maxPoint.Y - sttextlength;
                            }
                            else
                            {
                                leftBottomPointX = minPoint.X + offsetXYCoeff;
                                rightTopPointY = maxPoint.Y - sttextlength;
                            }
                        }

                        //Set Position
                        stampText.Position = new Point3d(leftBottomPointX, rightTopPointY, 0);
                    }

                    #endregion

                    // Only reached if every step succeeded. Any exception is passed on to the
                    // caller, nothing is committed, and no copy is saved.
                    transaction.Commit();
                }
                finally
                {
                    // Disposes every object that was opened or created here, whether or not the
                    // transaction committed.
                    if (dbObject != null)
                        dbObject.Dispose();
                    if (layoutObject != null)
                        layoutObject.Dispose();
                    if (bt != null)
                        bt.Dispose();
                    if (ms != null)
                        ms.Dispose();
                    if (watermarkText != null)
                        watermarkText.Dispose();
                    if (stampText != null)
                        stampText.Dispose();
                    if (pt1 != null)
                        pt1.Dispose();
                    if (pt2 != null)
                        pt2.Dispose();
                }
            }

            // The copy is saved beside the source with a new GUID and the extension appended to
            // the full name. Example: plan.dwg becomes plan.dwg followed by the GUID text and
            // .dwg, so repeated calls never collide.
            Guid dwgname = Guid.NewGuid();
            string str = setup.File.FullName + dwgname.ToString() + setup.File.Extension;
            
            // The security parameters pass empty strings and zero values with SignData and Rc4,
            // exactly as constructed here.
            SecurityParameters securityParameters = new SecurityParameters(String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty,
                                                                            SecurityActions.SignData, SecurityAlgorithm.Rc4, 0, 0);

            // Saving happens only after the transaction block completes. The database is disposed
            // right after, so the returned FileInfo is the only handle on the result.
            db2.SaveAs(str, securityParameters);
            db2.Dispose();

            return new FileInfo(str);
        }
        /// <summary>
        /// Calculate length, width, or diagonal of Text
        /// </summary>
        /// <param name="text">DBText</param>
        /// <param name="isDiagonal">true to return the diagonal</param>
        /// <param name="isHorizontal">true to return the width, otherwise the height</param>
        /// <returns></returns>
        private static double CalcTextLength(DBText text, bool isDiagonal, bool isHorizontal)
        {
            // GeometricExtents is the axis-aligned box around the text as currently rotated.
            Extents3d extents3d = text.GeometricExtents;
            double height = (extents3d.MaxPoint.Y) - (extents3d.MinPoint.Y);
            double width = (extents3d.MaxPoint.X) - (extents3d.MinPoint.X);

            // Returns the box diagonal when isDiagonal is set, whatever isHorizontal is. Example:
            // a box 30 wide and 40 high gives 50.
            if (isDiagonal) //Diagonal - isDiagonal must be true to set to Diagonal Mode
            {
                return Math.Sqrt(height * height + width * width);
            }
            else //Otherwise - either width or length
            {
                if (isHorizontal) //Width
                    return width;
                else //Length
                    return height;
            }
        }

        /// <summary>
        /// Removes one trailing character per pass and measures again until textLength is no longer
        /// greater than sheetsize. Text that already fits is left unchanged, and the final length
        /// is written back to the caller's variable through the ref parameter.
        /// </summary>
        private static void ShrinkTextLength(ref DBText text, double sheetsize, ref double textLength, bool isDiaonal, bool isHorizontal)
        {
            //The lastindex is count - 1
            while (textLength > sheetsize)
            {
                text.TextString = text.TextString.Remove(text.TextString.Length - 1);
                textLength = CalcTextLength(text, isDiaonal, isHorizontal);
            }
        }

        /// <summary>
        /// Get dwg filename(.dwg) and sheetnames
        /// </summary>
        /// <param name="fi">The .dwg file</param>
        /// <returns>layout</returns>
        public static List<Page> GetLayouts(FileInfo fi)
        {
            // Returns one Page per Layout entry of the drawing, in dictionary order.
            List<Page> returnList = new List<Page>();

            Database db = new Database(false, true);

            try
            {
                // Opens the file read-only in a side database. Two known error messages are
                // replaced by localized resource messages; any other exception is thrown on.
                db.ReadDwgFile(fi.FullName, FileShare.Read, false, String.Empty);
            }
            catch (System.Exception ex)
            {
                if (ex.Message == "eSecErrorDecryptingData")
                {
                    throw new System.Exception(Utilities.ResourceUtil.GetString("passwordRequiredforOpen"));
                }

                if (ex.Message == "eBadDwgHeader")
                {
                    throw new System.Exception(Utilities.ResourceUtil.GetString("badDwgHeader"));
                }

                throw ex;
            }

            using (Transaction transaction = db.TransactionManager.StartTransaction())
            {
                DBObject dbObject = null;
                DBObject layoutObject = null;
                // Any exception while enumerating layouts is swallowed, so the method returns the
                // pages collected up to that point, possibly none.
                try
                {
                    dbObject = transaction.GetObject(db.LayoutDictionaryId, OpenMode.ForRead);
                    if (dbObject is DBDictionary)
                    {
                        DBDictionary bdNames = (DBDictionary)dbObject;
                        foreach (DBDictionaryEntry item in bdNames)
                        {
                            layoutObject = transaction.GetObject(item.Value, OpenMode.ForRead);
                            if (layoutObject is Layout)
                            {
                                Layout layout = (Layout)layoutObject;

                                // Each Page starts with the file and the layout name, which
                                // ApplyPlotSettings later matches as setup.Sheet.
                                Page setup = new Page(fi, layout.LayoutName);

                                // Falls back to PrinterUtil.DefaultPrinter when the layout's plot
                                // configuration is not an installed printer.
                                if (PrinterUtil.IsPrinterInstalled(layout.PlotConfigurationName))
                                    setup.Device = layout.PlotConfigurationName;
                                else
                                    setup.Device = PrinterUtil.DefaultPrinter;

                                double sizeX = layout.PlotPaperSize.X;
                                double sizeY = layout.PlotPaperSize.Y;

                                // Converts millimetres to hundredths of an inch. Example: 297 by
                                // 210 becomes 1169.29 by 826.77.
                                sizeX = sizeX / 25.4 * 100;
                                sizeY = sizeY / 25.4 * 100;

                                // With no rotation or 180 degrees, the wider side decides: 1169 by
                                // 827 is Landscape. At 90 or 270 degrees the same paper counts as
                                // Portrait.
                                if (layout.PlotRotation == PlotRotation.Degrees000 || layout.PlotRotation == PlotRotation.Degrees180)
                                {
                                    if (sizeX > sizeY)
                                        setup.Setup.Orientation = PageSetup.SetupOrientation.Landscape;
                                    else
                                        setup.Setup.Orientation = PageSetup.SetupOrientation.Portrait;
                                }
                                else
                                {
                                    if (sizeX > sizeY)
                                        setup.Setup.Orientation = PageSetup.SetupOrientation.Portrait;
                                    else
                                        setup.Setup.Orientation = PageSetup.SetupOrientation.Landscape;
                                }

                                setup.Size = (new PaperSize(sizeX, sizeY));
                                // The raw size is replaced by a size the printer supports, with
                                // IsSameSize deciding which candidates count as equal.
                                setup.Size = PrinterUtil.GetPrinterCompatiblePaperSize(setup.Device, setup.Size, new MatchPaperSize(IsSameSize));

                                setup.Setup.Color = PageSetup.SetupColor.None;

                                // Maps each standard scale type to the matching PageSetup scale.
                                // Any other type falls to Custom with layout.StdScale stored as
                                // ScalePercentage, the value ApplyPlotSettings divides the sheet
                                // size by.
                                switch (layout.StdScaleType)
                                {
                                    case StdScaleType.ScaleToFit:
                                        setup.Setup.Scale = PageSetup.SetupScale.Fit;
                                        break;
                                    case StdScaleType.StdScale1To1:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOne;
                                        break;
                                    case StdScaleType.StdScale1To2:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneTwo;
                                        break;
                                    case StdScaleType.StdScale1To4:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneFour;
                                        break;
                                    case StdScaleType.StdScale1To8:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneEight;
                                        break;
                                    case StdScaleType.StdScale1To10:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneTen;
                                        break;
                                    case StdScaleType.StdScale1To16:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneSixteen;
                                        break;
                                    case StdScaleType.StdScale1To20:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneTwenty;
                                        break;
                                    case StdScaleType.StdScale1To30:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneThirty;
                                        break;
                                    case StdScaleType.StdScale1To40:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneFourty;
                                        break;
                                    case StdScaleType.StdScale1To50:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneFifty;
                                        break;
                                    case StdScaleType.StdScale1To100:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToOneHundred;
                                        break;
                                    case StdScaleType.StdScale2To1:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToTwo;
                                        break;
                                    case StdScaleType.StdScale4To1:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToFour;
                                        break;
                                    case StdScaleType.StdScale8To1:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToEight;
                                        break;
                                    case StdScaleType.StdScale10To1:
                                        setup.Setup.Scale = PageSetup.SetupScale.ScaleToTen;
                                        break;
                                    default:
                                        setup.Setup.Scale = PageSetup.SetupScale.Custom;
                                        setup.Setup.ScalePercentage = layout.StdScale;
                                        break;
                                }

                                // A page is added only after all its settings are filled in, so a
                                // failure halfway through one layout adds nothing for it.
                                returnList.Add(setup);
                            }
                        }
                    }
                }
                catch
                {
                }
                finally
                {
                    if (layoutObject != null)
                        layoutObject.Dispose();
                    if (dbObject != null)
                        dbObject.Dispose();
                }
            }

            // Disposed after the transaction ends; the returned pages hold no database objects.
            db.Dispose();

            return returnList;
        }

        /// <summary>
        /// Get terget texststyle ID that Windows has already supported.
        /// </summary>
        /// <param name="db">target database</param>
        /// <param name="textStyleName">textstyle name</param>
        /// <param name="fontname">system fontname</param>
        /// <returns>textstyle ObjectID</returns>
        private static ObjectId AddTextStyle(Database db, string textStyleName, string fontname)
        {
            // A default ObjectId is returned when any step fails, and callers test it with
            // IsValid.
            ObjectId textstyleID = new ObjectId();

            // When called from ApplyPlotSettings this starts a nested transaction inside the open
            // one, so the new style becomes final only when the outer transaction commits.
            using (Transaction transaction = db.TransactionManager.StartTransaction())
            {
                DBObject dbObject = null;
                TextStyleTableRecord dtr = null;
                try
                {
                    // Any exception in this block, such as a font name missing from
                    // SystemFontsDictionary (KeyNotFoundException), is swallowed by the outer
                    // catch and the default id is returned.
                    dbObject = transaction.GetObject(db.TextStyleTableId, OpenMode.ForWrite);
                    if (dbObject is TextStyleTable)
                    {
                        TextStyleTable tst = (TextStyleTable)dbObject;
                        dtr = new TextStyleTableRecord();
                        dtr.Name = textStyleName;
                        Autodesk.AutoCAD.GraphicsInterface.FontDescriptor font = new Autodesk.AutoCAD.GraphicsInterface.FontDescriptor(fontname, true, false, 1, 1);
                        dtr.Font = font;
                        // Looks up the font file by lowercase font name, the same form
                        // InitialSystemFontsDictionary stores as keys.
                        dtr.FileName = SystemFontsDictionary[fontname.ToLower()];

                        tst.Add(dtr);

                        try
                        {
                            // Makes the new style the drawing's current text style; a failure here
                            // is ignored and the style is still returned.
                            db.Textstyle = dtr.Id;
                        }
                        catch
                        {
                            //ignore this error
                        }

                        // The id is recorded before the record is registered with the transaction
                        // and committed.
                        textstyleID = dtr.Id;
                        transaction.AddNewlyCreatedDBObject(dtr, true);
                        transaction.Commit();
                    }
                }
                catch
                {
                }
                finally
                {
                    if (dbObject != null)
                        dbObject.Dispose();
                    if (dtr != null)
                        dtr.Dispose();
                }
            }

            return textstyleID;
        }

        /// <summary>
        /// Check whether the paper sizes match within 5 units, in either orientation.
        /// </summary>
        /// <param name="sizeA"></param>
        /// <param name="sizeB"></param>
        /// <returns></returns>
        private static bool IsSameSize(PaperSize sizeA, PaperSize sizeB)
        {
            // Compares width and height directly and also crossed, each within 5 units. Example:
            // 1169.29 by 826.77 matches 827 by 1169 through the crossed check (differences 0.29
            // and 0.23).
            bool equal = Math.Abs(sizeA.Width - sizeB.Width) < 5 && Math.Abs(sizeA.Height - sizeB.Height) < 5;
            bool equalVertical = Math.Abs(sizeA.Height - sizeB.Width) < 5 && Math.Abs(sizeA.Width - sizeB.Height) < 5;
            return equal || equalVertical;
        }

        /// <summary>
        /// Builds the font map lazily on first access. If the registry yields no entries, the map
        /// stays empty and every access tries again.
        /// </summary>
        public static Dictionary<string, string> SystemFontsDictionary
        {
            get
            {
                if (m_systemFontsDic.Count > 0)
                    return m_systemFontsDic;

                InitialSystemFontsDictionary();
                return m_systemFontsDic;
            }
        }

        private static void InitialSystemFontsDictionary()
        {
            string fontsRegistryPath = string.Empty;

            OperatingSystem os = Environment.OSVersion;
            PlatformID pid = os.Platform;
            // The registry path depends only on the platform: Win32Windows uses the Windows path,
            // and every other platform uses the Windows NT path.
            if (pid == PlatformID.Win32Windows)
            {
                fontsRegistryPath = "SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Fonts";
            }
            else
            {
                fontsRegistryPath = "SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion\\Fonts";
            }

            RegistryKey rkLocal = Registry.LocalMachine;
            // Reads the per-machine font list, whose value names are font display names and whose
            // data is the string stored for each.
            RegistryKey rkFonts = rkLocal.OpenSubKey(fontsRegistryPath);

            string[] fontValueNames = rkFonts.GetValueNames();
            foreach (string item in fontValueNames)
            {
                string fontName = item;
                string pathName = (string)rkFonts.GetValue(fontName);

                // Strips the known suffixes so that a name such as "Sample Bold (TrueType)"
                // becomes the key "sample bold".
                if (fontName.Contains(" (TrueType)"))
                {
                    fontName = fontName.Replace(" (TrueType)", string.Empty);
                }

                if (fontName.Contains(" (All res)"))
                {
                    fontName = fontName.Replace(" (All res)", string.Empty);
                }

                if (fontName.Contains(" (VGA res)"))
                {
                    fontName = fontName.Replace(" (VGA res)", string.Empty);
                }

                fontName = fontName.TrimEnd().ToLower();
                // A combined entry such as "sample & sample math" adds each part as its own key
                // ("sample", "sample math") sharing one data string. The combined name is also
                // added below. Duplicate names keep the first entry read.
                if (fontName.Contains("&"))
                {
                    string[] fonts = fontName.Split('&');
                    foreach (string font in fonts)
                    {
                        string singleFont = font.TrimEnd().TrimStart();
                        if (!m_systemFontsDic.ContainsKey(singleFont))
                            m_systemFontsDic.Add(singleFont, pathName);
                    }
                }

                if (!m_systemFontsDic.ContainsKey(fontName))
                    m_systemFontsDic.Add(fontName, pathName);
            }
        }
    }
}
