using System;
using System.IO;
using AutoCADHost;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AcDxPublishUi.Tests
{
	// Scripts typed into the host stand-in with the plug-in loaded; the dialog's answers are
	// lines of the script. BLKTEMPLATE is the host's publish service calling the dialog the
	// plug-in registered at Initialize.
	public class BlockTemplateDialogTests
	{
		static readonly string Plugin = typeof(Autodesk.AutoCAD.AcDxPublishUi.Commands).Assembly.Location;
		static readonly string Dir = Path.Combine(Path.GetTempPath(), "acdxpublishui-tests");

		static BlockTemplateDialogTests()
		{
			Directory.CreateDirectory(Dir);
		}

		static string Run(string script) { return Host.RunScript(script, Plugin); }

		[Fact]
		public void PubblkdlgSavesANewTemplateOnceItHasAName()
		{
			string blk = Path.Combine(Dir, "new");
			File.Delete(blk + ".blk");
			string output = Run("PUBBLKDLG\nbtnOK\ntextBlkFile=" + blk + ";btnOK\n");
			Assert.Equal(2, output.Split(new[] { "[New Block Template]" }, StringSplitOptions.None).Length - 1);
			Assert.Equal("DXE-TEMPLATE\n", File.ReadAllText(blk + ".blk"));
		}

		[Fact]
		public void PublishServiceEditsATemplateAndGetsItsPathAndDrawings()
		{
			string old = Path.Combine(Dir, "old.blk"), saved = Path.Combine(Dir, "saved.blk");
			// Paths are kept as given (a case-sensitive file system tells them apart).
			File.WriteAllText(old, "DXE-TEMPLATE\n/tmp/DWG Set/Tower-A.dwg\n/tmp/DWG Set/Tower-B.dwg\n");
			string output = Run("BLKTEMPLATE\n" + old + "\nlistDrawings=#0;btnRemove;textBlkFile=" + saved + ";Save\n");
			Assert.Contains("Block template dialog: OK " + saved, output);
			Assert.Contains("drawing: /tmp/DWG Set/Tower-B.dwg", output);
			Assert.DoesNotContain("Tower-A", output);
			Assert.Equal("DXE-TEMPLATE\n/tmp/DWG Set/Tower-B.dwg\n", File.ReadAllText(saved));
		}

		[Fact]
		public void PublishServiceTemplateOfTheCurrentDrawingListsTheActiveDocument()
		{
			string current = Path.Combine(Dir, "current.blk");
			File.WriteAllText(current, "DXE-TEMPLATE\nCURRENTDWGONLY\n");
			string output = Run("BLKTEMPLATE\n" + current + "\nbtnOK\n");
			Assert.Contains("Block template dialog: OK " + current, output);
			Assert.Contains("drawing: Drawing1.dwg", output);
			// The open drawing goes in by its database, saved under the document's name.
			Assert.Equal("DXE-TEMPLATE\nDrawing1.dwg\n", File.ReadAllText(current));
		}

		[Fact]
		public void PublishServiceCancelledGetsNoPath()
		{
			string output = Run("BLKTEMPLATE\n\nbtnCancel\n");
			Assert.Contains("Block template dialog: cancelled", output);
		}
	}
}
