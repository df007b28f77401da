/*
 * Inherits Print and Supports from InventorDefaultPrintHandler and overrides only Pages. Pages
 * builds one page without opening the file, using the default printer, that printer's default
 * paper size, fit scale and black-and-white.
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
    public class InventorPresentationPrintHandler : InventorDefaultPrintHandler
    {
        override public List<Page> Pages(System.IO.FileInfo fi)
        {
            List<Page> Pages = new List<Page>();
            Page page = new Page(fi, null);

            page.Device = PrinterUtil.DefaultPrinter;         //default printer
            page.Size = PrinterUtil.GetDefaultPaperSize(page.Device);

            page.Setup.Scale = PageSetup.SetupScale.Fit;
            page.Setup.Color = PageSetup.SetupColor.BlackWhite;

            Pages.Add(page);
            return Pages;
        }
    }
}
