/*
 * Prints a document as one page through the application's print manager and supports only size and
 * copies. Pages reads the printer stored in the file through the apprentice and falls back to the
 * default printer when that one is not installed. It then fills in the default paper size, fit
 * scale and black-and-white. Print sets the project file, opens the document, applies the page's
 * device, size and copies, and submits. It then closes the active document and restores
 * m_previousProjectFile when that is not null.
 */
using System.IO;
using System.Collections.Generic;
using System.Management;

using Connectivity.Common.BatchPlot;
using Connectivity.Explorer.Document;
using Inventor;
using System.Windows.Forms;

namespace Connectivity.Explorer.ExtensionHandlerInventor
{
    /// <summary>
    /// Summary description for InventorDefaultPrintHandler.
    /// </summary>
    public class InventorDefaultPrintHandler : InventorPrintHandler
    {
        #region InventorPrintHandler Members

        override public void Print(Page setup)
        {
            // The project is set before Open, and m_previousProjectFile, when not null, is
            // restored after printing.
            SetProjectFile(setup);
            _Document drawingDoc = InventorApplication.Documents.Open(setup.File.FullName, true);
            ((Inventor.Document)drawingDoc).PrintManager.Printer = setup.Device;

            // This fixed paper size enum value is set before the explicit height and width, which
            // are the setup size times 0.0254; e.g. a width of 1100 gives 27.94.
            const int paperSizeA = 14355;
            ((Inventor.Document)drawingDoc).PrintManager.PaperSize = (PaperSizeEnum)paperSizeA;
            ((Inventor.Document)drawingDoc).PrintManager.PaperHeight = (setup.Size.Height * 0.0254);
            ((Inventor.Document)drawingDoc).PrintManager.PaperWidth = (setup.Size.Width * 0.0254);

            ((Inventor.Document)drawingDoc).PrintManager.NumberOfCopies = setup.Copies;

            //do not support settings of color and scale
            ((Inventor.Document)drawingDoc).PrintManager.SubmitPrint();
            ((Inventor.Document)InventorApplication.ActiveDocument).Close(true/*saveChanges*/);

            if (m_previousProjectFile != null)
            {
                InventorApplication.FileLocations.FileLocationsFile = m_previousProjectFile;
            }
        }

        override public bool Supports(Connectivity.Common.BatchPlot.PrintHandlerCapabilities cap)
        {
            // Any capability not listed, including unknown values, is reported as unsupported.
            switch (cap)
            {
                case Connectivity.Common.BatchPlot.PrintHandlerCapabilities.SizeSetup:
                case Connectivity.Common.BatchPlot.PrintHandlerCapabilities.CopiesSetup:
                    return true;
                case Connectivity.Common.BatchPlot.PrintHandlerCapabilities.ScaleSetup:
                case Connectivity.Common.BatchPlot.PrintHandlerCapabilities.ColorSetup:
                default:
                    return false;
            }
        }

        override public List<Page> Pages(System.IO.FileInfo fi)
        {
            List<Page> Pages = new List<Page>();
            Page page = new Page(fi, null);

            ApprenticeServerDocument oDoc = InventorApprentice.Open(fi.FullName);
            // If the printer saved in the file is not installed here, the default printer is used
            // instead.
            if (!PrinterUtil.IsPrinterInstalled(oDoc.PrintManager.Printer))
            {
                page.Device = PrinterUtil.DefaultPrinter; ;//default printer
            }
            else
            {
                page.Device = oDoc.PrintManager.Printer;
            }
            page.Size = PrinterUtil.GetDefaultPaperSize(page.Device);

            page.Setup.Scale = PageSetup.SetupScale.Fit;
            page.Setup.Color = PageSetup.SetupColor.BlackWhite;

            Pages.Add(page);
            // The document is closed explicitly only when SoftwareVersion.Major is above 11; the
            // apprentice itself is always closed.
            if(InventorApprentice.SoftwareVersion.Major>11)
                oDoc.Close();
            InventorApprentice.Close();
            return Pages;
        }

        #endregion
    }
}
