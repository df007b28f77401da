/*
 * Runs the layer-tool commands end to end. Each test appends a script to a fixed setup, types it
 * into the host with the plugin assembly loaded, and searches the returned transcript. Scripts end
 * in LIST or LAYERS so that the final object and layer states appear in that text. The assembly
 * attribute turns off parallel tests, so only one script runs in the host at a time.
 */
using System;
using System.Linq;
using AutoCADHost;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AcLayerTools.Tests
{
	// Each test types a script into the host stand-in with the layer tools loaded. Handles (hex):
	// after the setup's two layers the points are 13, 14 and 15.
	public class LayerToolsCommandTests
	{
		/// <summary>
		/// The plugin assembly's path, handed to the host so that every script runs with the layer
		/// commands loaded.
		/// </summary>
		static readonly string Plugin = typeof(Autodesk.AutoCAD.LayerTools.Commands).Assembly.Location;

		// Layers Walls and Doors, points 11 and 12 on layer 0, point 13 on Walls (then current layer 0 again).
		const string Setup = "LAYERNEW\nWalls\nLAYERNEW\nDoors\nPOINT\n1,1\nPOINT\n2,2\nSETVAR\nCLAYER\nWalls\nPOINT\n3,3\nSETVAR\nCLAYER\n0\n";

		/// <summary>
		/// Prefixing Setup gives every test the same drawing. By the tests' own picks, 13 and 14
		/// are on layer 0, 15 is on Walls, and 0 is current.
		/// </summary>
		static string Run(string script) { return Host.RunScript(Setup + script, Plugin); }

		/// <summary>
		/// Takes the last matching line, so the final LIST wins. Last throws when the handle was
		/// never listed, and the trailing " DBPoint" keeps a handle from matching a longer one.
		/// </summary>
		static string Listed(string output, string handle)
		{
			return output.Split('\n').Last(l => l.StartsWith(handle + " DBPoint"));
		}

		[Fact]
		public void LaycurMovesSelectedObjectsToTheCurrentLayer()
		{
			// Doors is made current, 13 and 15 are picked, and an empty line ends the selection;
			// 14 is left out to show that only picked objects move.
			string output = Run("SETVAR\nCLAYER\nDoors\nLAYCUR\n13 15\n\nLIST\n");
			Assert.Contains("2 objects changed to layer \"Doors\"", output);
			Assert.Contains("layer=Doors", Listed(output, "13"));
			Assert.Contains("layer=0", Listed(output, "14"));
			Assert.Contains("layer=Doors", Listed(output, "15"));
		}

		[Fact]
		public void LaycurLeavesObjectsOnLockedLayers()
		{
			// 15 sits on Walls, so locking Walls first makes LAYCUR drop it from the selection.
			string output = Run("LAYERSET\nWalls\nLock\nLAYCUR\n15\n\nLIST\n");
			Assert.Contains("1 were filtered out", output);
			Assert.Contains("layer=Walls", Listed(output, "15"));
		}

		[Fact]
		public void LayonTurnsAllLayersOnAndNamesFrozenOnes()
		{
			string output = Run("LAYERSET\nWalls\nOff\nLAYERSET\nDoors\nOff\nLAYERSET\nDoors\nFreeze\nLAYON\nLAYERS\n");
			Assert.Contains("Layer \"Doors\" is frozen and will not be displayed.", output);
			Assert.Contains("All layers have been turned on.", output);
			Assert.Contains(" Walls on thawed", output);
			Assert.Contains(" Doors on frozen", output);
		}

		[Fact]
		public void LaythwThawsAllLayers()
		{
			string output = Run("LAYERSET\nWalls\nFreeze\nLAYERSET\nDoors\nFreeze\nLAYTHW\nLAYERS\n");
			Assert.Contains("All layers have been thawed.", output);
			Assert.Contains(" Walls on thawed", output);
			Assert.Contains(" Doors on thawed", output);
		}

		[Fact]
		public void LaylckLocksThePickedObjectsLayerOnce()
		{
			// The first LAYLCK gets an empty reply, reports it and asks again; the second LAYLCK
			// finds Walls already locked.
			string output = Run("LAYLCK\n\n15\nLAYLCK\n15\nLAYERS\n");
			Assert.Contains("Nothing selected.", output);
			Assert.Contains("Layer \"Walls\" has been locked.", output);
			Assert.Contains("Layer \"Walls\" is already locked.", output);
			Assert.Contains(" Walls on thawed locked", output);
		}

		[Fact]
		public void LayulkUnlocksThePickedObjectsLayer()
		{
			string output = Run("LAYULK\n15\nLAYERSET\nWalls\nLock\nLAYULK\n15\nLAYERS\n");
			Assert.Contains("Layer \"Walls\" is not locked.", output);
			Assert.Contains("Layer \"Walls\" has been unlocked.", output);
			Assert.Contains(" Walls on thawed unlocked", output);
		}

		[Fact]
		public void LaymchMovesSelectedObjectsToThePickedObjectsLayer()
		{
			// 13 and 14 are the objects to move; after the empty line, 15 is the object whose
			// layer they take.
			string output = Run("LAYMCH\n13 14\n\n15\nLIST\n");
			Assert.Contains("2 objects changed to layer \"Walls\".", output);
			Assert.Contains("layer=Walls", Listed(output, "13"));
			Assert.Contains("layer=Walls", Listed(output, "14"));
		}

		[Fact]
		public void LaymchByNameRefusesBadCharactersAndCreatesAMissingLayer()
		{
			// The first run types Ro<of, is refused, retries with Roof and answers No to creating
			// it, so 13 stays on 0. In the second run an empty answer lets Roof be created.
			string output = Run("-LAYMCH\n13\n\nName\nRo<of\nRoof\nNo\n-LAYMCH\n14\n\nType-it\nRoof\n\nLIST\nLAYERS\n");
			Assert.Contains("Invalid characters in layer name.", output);
			Assert.Contains("layer=0", Listed(output, "13"));
			Assert.Contains("One object changed to layer \"Roof\".", output);
			Assert.Contains("layer=Roof", Listed(output, "14"));
			Assert.Contains(" Roof on", output);
		}

		[Fact]
		public void LaymchByNameTakesTheLayerChosenInTheDialog()
		{
			// Without the dash a dialog opens; each script line sets controls and ends with the
			// button to click. Cancel leaves 15 on Walls.
			string output = Run("LAYMCH\n13 14\n\nName\nlistLayers=Doors;btnOK\nLAYMCH\n15\n\nName\nbtnCancel\nLIST\n");
			Assert.Contains("2 objects changed to layer \"Doors\".", output);
			Assert.Contains("layer=Doors", Listed(output, "14"));
			Assert.Contains("layer=Walls", Listed(output, "15"));
		}

		[Fact]
		public void LaymchWithNothingPickedOffersTheCurrentLayer()
		{
			string output = Run("SETVAR\nCLAYER\nDoors\n-LAYMCH\n15\n\n\nYes\nLIST\n");
			Assert.Contains("Nothing selected.", output);
			Assert.Contains("One object changed to layer \"Doors\". (the current layer)", output);
			Assert.Contains("layer=Doors", Listed(output, "15"));
		}
	}
}
