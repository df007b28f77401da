/*
 * Exercises the DWF and DGN underlay attach, clip and adjust commands by running scripts through
 * the host with the plugin loaded. Results are read from the last LIST line for a handle and from
 * a count of the definitions dictionary in the named objects dictionary. A static constructor
 * writes the underlay files the commands read: one line per sheet or model, giving its name, its
 * units and four extent numbers. Parallel tests are off, so every script runs against the single
 * active document on its own.
 */
using System;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using AutoCADHost;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AcUnderlay.Tests
{
	// Each test types a script into the host stand-in with the underlay commands loaded (dialogs
	// answered from the script, so the tests run under xvfb). Handles are hex: in a new drawing
	// the first attach makes the definitions dictionary 11, the definition 12 and the reference 13;
	// a second type's attach then makes 14, 15 and 16.
	public class UnderlayCommandTests
	{
		static readonly string Plugin = typeof(Autodesk.AutoCAD.Underlay.Commands).Assembly.Location;
		static readonly string Dir = Path.Combine(Path.GetTempPath(), "acunderlay-tests");
		static readonly string Plan = Path.Combine(Dir, "plan.dwf");
		static readonly string Site = Path.Combine(Dir, "site.dgn");

		/// <summary>
		/// Runs once before the first test. Creating the "other" subfolder also creates Dir. The
		/// second plan.dwf has the same file name as Plan, which the name-clash tests need.
		/// </summary>
		static UnderlayCommandTests()
		{
			Directory.CreateDirectory(Path.Combine(Dir, "other"));
			// Sheets in millimetres and inches; models in metres.
			File.WriteAllText(Plan, "Ground floor;Millimeters;0,0,200,100\nUpper floor;Inches;0,0,11,8.5;partial\n");
			File.WriteAllText(Path.Combine(Dir, "other", "plan.dwf"), "Roof;Millimeters;0,0,50,50\n");
			File.WriteAllText(Site, "Default;Meters;0,0,10,5\nDetail;;0,0,2,2\n");
		}

		static string Run(string script) { return Host.RunScript(script, Plugin); }

		/// <summary>
		/// The trailing space stops "1" from matching "13". Last picks the final listing when a
		/// script runs LIST more than once.
		/// </summary>
		static string Line(string output, string handle)
		{
			return output.Split('\n').Last(l => l.StartsWith(handle + " "));
		}

		/// <summary>
		/// Reads the active document's database inside a transaction that is never committed. It
		/// returns 0 when the sub-dictionary was never made, so a cancelled attach counts the same
		/// as an empty one.
		/// </summary>
		static int Definitions(string dictKey)
		{
			Database db = Application.DocumentManager.MdiActiveDocument.Database;
			using (Transaction t = db.TransactionManager.StartTransaction())
			{
				DBDictionary nod = (DBDictionary)t.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead);
				return nod.Contains(dictKey) ? ((DBDictionary)t.GetObject(nod.GetAt(dictKey), OpenMode.ForRead)).Count : 0;
			}
		}

		/// <summary>
		/// {0} takes the file path. The answers pick Ground floor at 0,0 with scale 1 and rotation
		/// 0.
		/// </summary>
		const string AttachPlan = "-DWFATTACH\n{0}\nGround floor\n0,0\n1\n0\n";

		[Fact]
		public void DwfAttachCmdLineListsSheetsAndPlacesTheChosenOne()
		{
			// The missing file is reported and asked for again. "?" with the pattern U* lists only
			// Upper floor, and the lower-case "upper floor" still picks it. The definition is
			// named from the file name and the sheet.
			string output = Run("-DWFATTACH\n" + Path.Combine(Dir, "missing.dwf") + "\n" + Plan + "\n?\nU*\nupper floor\n5,5\n2\n90\nLIST\n");
			Assert.Contains("File not found", output);
			Assert.Contains("\nUpper floor", output);
			Assert.DoesNotContain("\nGround floor", output);
			// Upper floor is 11 by 8.5 Inches: 11 × 25.4 = 279.4 and 8.5 × 25.4 = 215.9
			// millimetres.
			Assert.Contains("Size: 279.4000 x 215.9000 Millimeters", output);
			string line = Line(output, "13");
			Assert.Contains("DwfReference", line);
			Assert.Contains("definition=plan-Upper floor", line);
			Assert.Contains("at=(5,5,0) scale=2 rotation=90", line);
		}

		[Fact]
		public void DwfAttachCmdLineCancelledLeavesNoDefinition()
		{
			// The unknown sheet is refused. The ^C at the insertion prompt then cancels after the
			// sheet was chosen, and neither a reference nor a definition is left.
			string output = Run("-DWFATTACH\n" + Plan + "\nNo such sheet\nGround floor\n^C\nLIST\n");
			Assert.Contains("\"No such sheet\" is not in", output);
			Assert.DoesNotContain("DwfReference", output);
			Assert.Equal(0, Definitions("ACAD_DWFDEFINITIONS"));
		}

		[Fact]
		public void DgnAttachCmdLineTakesTheFirstModelAndScalesItsUnits()
		{
			// The empty reply takes the first model, Default, and two more empty replies keep the
			// default scale and rotation. The Meters model comes out at scale 1000, where the
			// Millimeters sheet in the next tests comes out at 1.
			string output = Run("-DGNATTACH\n" + Site + "\n\n1,2\n\n\nLIST\n");
			string line = Line(output, "13");
			Assert.Contains("DgnReference", line);
			Assert.Contains("item=Default", line);
			Assert.Contains("at=(1,2,0) scale=1000", line);
		}

		[Fact]
		public void DwfAttachDialogPlacesTheSheetWithTheDialogsScale()
		{
			// With checkBoxSpecifyScale off, the scale comes from textBoxScale. The insertion
			// point is still asked for, and 4,4 answers it.
			string output = Run("DWFATTACH\n" + Plan + "\nListBox=Ground floor;checkBoxSpecifyScale=false;textBoxScale=3;btn_ok\n4,4\nLIST\n");
			string line = Line(output, "13");
			Assert.Contains("definition=plan-Ground floor", line);
			Assert.Contains("at=(4,4,0) scale=3", line);
		}

		[Fact]
		public void AttachDialogsOkWithTheirDefaultsPlaceTheFirstItemAtItsUnitsScale()
		{
			// The sheet list is left as the dialog shows it; the scale is the dialog's, not asked.
			const string Ok = "checkBoxSpecifyInsertionPt=true;checkBoxSpecifyScale=false;btn_ok\n";
			// The same answers close both dialogs. The DWF attach makes 11 to 13 and the DGN
			// attach 14 to 16, so the DGN reference is 16.
			string output = Run("DWFATTACH\n" + Plan + "\n" + Ok + "4,4\nDGNATTACH\n" + Site + "\n" + Ok + "1,2\nLIST\n");
			Assert.Contains("item=Ground floor at=(4,4,0) scale=1 ", Line(output, "13"));
			Assert.Contains("item=Default at=(1,2,0) scale=1000 ", Line(output, "16"));
		}

		[Fact]
		public void DgnAttachDialogCancelledAddsNothing()
		{
			string output = Run("DGNATTACH\n" + Site + "\nbtn_cancel\nLIST\n");
			Assert.DoesNotContain("DgnReference", output);
			Assert.Equal(0, Definitions("ACAD_DGNDEFINITIONS"));
		}

		[Fact]
		public void DwfAttachDialogAsksANewNameForAnotherFileOfTheSameName()
		{
			// Plan is attached first from the command line. Attaching the other plan.dwf then
			// opens a naming dialog, answered with roofplan, before the sheet list. With neither
			// checkbox on, no point or scale is asked for.
			string output = Run(string.Format(AttachPlan, Plan) + "DWFATTACH\n" + Path.Combine(Dir, "other", "plan.dwf") +
				"\ntextBoxKey=roofplan;btn_ok\nListBox=Roof;checkBoxSpecifyInsertionPt=false;checkBoxSpecifyScale=false;btn_ok\nLIST\n");
			Assert.Contains("definition=plan-Ground floor", Line(output, "13"));
			Assert.Contains("definition=roofplan-Roof", output);
			Assert.Equal(2, Definitions("ACAD_DWFDEFINITIONS"));
		}

		[Fact]
		public void DwfAttachDialogWithTheNewNameCancelledAttachesTheChosenSheetOfTheExistingUnderlay()
		{
			// The other plan.dwf gets no name, so the dialog offers only the drawing's plan and its sheets.
			string output = Run(string.Format(AttachPlan, Plan) + "DWFATTACH\n" + Path.Combine(Dir, "other", "plan.dwf") +
				"\nbtn_cancel\nListBox=Upper floor;checkBoxSpecifyInsertionPt=false;checkBoxSpecifyScale=false;btn_ok\nLIST\n");
			// Only the final listing is checked for Roof, not the transcript before it.
			Assert.DoesNotContain("failed", output);
			Assert.Contains("definition=plan-Upper floor file=" + Plan + " item=Upper floor ", output);
			Assert.DoesNotContain("Roof", output.Substring(output.LastIndexOf("Command: LIST")));
		}

		[Fact]
		public void DwfClipRejectsOtherUnderlaysThenClipsAndTurnsTheClipOff()
		{
			// The DWF reference is 13 and the DGN reference 16. DWFCLIP refuses 16, accepts 13,
			// and an empty reply takes the default option before R and two corners. The later OFF
			// shows up as clipped=False in the last listing.
			string output = Run(string.Format(AttachPlan, Plan) + "-DGNATTACH\n" + Site + "\n\n0,0\n\n\n" +
				"DWFCLIP\n16\n13\n\nR\n10,10\n50,40\nLIST\nDWFCLIP\n13\nOFF\nLIST\n");
			Assert.Contains("The object is not a DWF underlay.", output);
			Assert.Contains("clipped=True clip=(10,10) (50,40)", output);
			Assert.Contains("clipped=False", Line(output, "13"));
		}

		[Fact]
		public void DgnClipTakesAPolygonAndRefusesOneWithoutArea()
		{
			// The first polygon's three points lie on one line and are refused; the second run's
			// triangle is kept.
			string output = Run("-DGNATTACH\n" + Site + "\n\n0,0\n1\n0\nDGNCLIP\n13\nNew\nPolygonal\n0,0\n10,0\n20,0\n\nDGNCLIP\n13\n\nP\n0,0\n4,0\n4,3\n\nLIST\n");
			Assert.Contains("The boundary encloses no area.", output);
			Assert.Contains("clipped=True clip=(0,0) (4,0) (4,3)", Line(output, "13"));
		}

		[Fact]
		public void DwfAdjustSetsFadeContrastAndMonochromeWithinLimits()
		{
			// Fade 90 is refused and 60 accepted. An empty reply leaves contrast at 20, and the L
			// reply selects 13 for the monochrome change.
			string output = Run(string.Format(AttachPlan, Plan) + "-DWFADJUST\n13\n\nFade\n90\n60\nDWFADJUST\n13\n\nContrast\n\nDWFADJUST\nL\n\nMonochrome\nYes\nLIST\n");
			Assert.Contains("Value must be between 0 and 80.", output);
			Assert.Contains("fade=60 contrast=20 monochrome=True", Line(output, "13"));
		}

		[Fact]
		public void DgnAdjustOnlyTakesDgnUnderlays()
		{
			// ALL picks both underlays and the DWF one is filtered out. The contrast of 101 is
			// refused and 75 goes only to 16, while 13 keeps 20.
			string output = Run(string.Format(AttachPlan, Plan) + "-DGNATTACH\n" + Site + "\n\n0,0\n\n\n-DGNADJUST\nALL\n\nContrast\n101\n75\nDGNADJUST\n13\n\nLIST\n");
			Assert.Contains("1 were filtered out", output);
			Assert.Contains("Value must be between 0 and 100.", output);
			Assert.Contains("contrast=20", Line(output, "13"));
			Assert.Contains("contrast=75", Line(output, "16"));
		}
	}
}
