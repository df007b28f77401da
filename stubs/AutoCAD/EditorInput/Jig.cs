// Stands in for the CAD host's jigs: an entity placed by points, distances and angles typed on the console.
using System;
using System.Globalization;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.StandIn;

namespace Autodesk.AutoCAD.EditorInput
{
	public enum SamplerStatus
	{
		OK = 0,
		NoChange = 1,
		Cancel = 2,
	}

	public enum CursorType
	{
		NotSpecified = -1,
		Crosshair = 0,
		RubberBand = 2,
	}

	[Flags]
	public enum UserInputControls
	{
		GovernedByOrthoMode = 0x1,
		NullResponseAccepted = 0x2,
		DontEchoCancelForCtrlC = 0x4,
		DontUpdateLastPoint = 0x8,
		NoDwgLimitsChecking = 0x10,
		NoZeroResponseAccepted = 0x20,
		NoNegativeResponseAccepted = 0x40,
		Accept3dCoordinates = 0x80,
		AcceptMouseUpAsPoint = 0x100,
		AnyBlankTerminatesInput = 0x200,
	}

	public abstract partial class Jig
	{
		protected Jig() { }
		internal abstract SamplerStatus Sample(JigPrompts prompts);
		internal abstract void Apply();
	}

	public abstract partial class EntityJig : Jig
	{
		readonly Entity entity;
		protected EntityJig(Entity entity) { this.entity = entity; }
		protected Entity Entity { get { return entity; } }
		protected internal abstract bool Update();
		protected internal abstract SamplerStatus Sampler(JigPrompts prompts);
		internal override SamplerStatus Sample(JigPrompts prompts) { return Sampler(prompts); }
		internal override void Apply() { Update(); }
	}

	public abstract partial class JigPromptOptions : PromptOptions
	{
		protected JigPromptOptions(string message) : base(message) { }
		protected JigPromptOptions(string message, string globalKeywords) : base(message, globalKeywords) { }
		public UserInputControls UserInputControls { get; set; }
		public CursorType Cursor { get; set; }
	}

	public partial class JigPromptPointOptions : JigPromptOptions
	{
		public JigPromptPointOptions(string message) : base(message) { }
		public JigPromptPointOptions(string message, string globalKeywords) : base(message, globalKeywords) { }
		public Point3d BasePoint { get; set; }
		public bool UseBasePoint { get; set; }
	}

	public partial class JigPromptDistanceOptions : JigPromptOptions
	{
		public JigPromptDistanceOptions(string message) : base(message) { }
		public JigPromptDistanceOptions(string message, string globalKeywords) : base(message, globalKeywords) { }
		public Point3d BasePoint { get; set; }
		public bool UseBasePoint { get; set; }
		public double DefaultValue { get; set; }
	}

	public partial class JigPromptAngleOptions : JigPromptOptions
	{
		public JigPromptAngleOptions(string message) : base(message) { }
		public JigPromptAngleOptions(string message, string globalKeywords) : base(message, globalKeywords) { }
		public Point3d BasePoint { get; set; }
		public bool UseBasePoint { get; set; }
		public double DefaultValue { get; set; }
	}

	// A distance may be typed as a number or as a point (its distance from the base point); an
	// angle as degrees or as a point (its direction from the base point).
	public partial class JigPrompts
	{
		internal JigPrompts() { }
		internal PromptResult LastResult { get; private set; }

		public PromptPointResult AcquirePoint(JigPromptPointOptions options)
		{
			PromptPointResult r = Acquire(options, (string text, out Point3d p) => Editor.TryParsePoint(text, out p),
				(s, k, v) => new PromptPointResult(s, k, v), Point3d.Origin, v => null);
			LastResult = r;
			return r;
		}

		public PromptDoubleResult AcquireDistance(JigPromptDistanceOptions options)
		{
			PromptDoubleResult r = Acquire(options, (string text, out double d) => ParseDistance(text, options.BasePoint, options.UseBasePoint, out d),
				(s, k, v) => new PromptDoubleResult(s, k, v), options.DefaultValue, v => Check(v, options.UserInputControls));
			LastResult = r;
			return r;
		}

		public PromptDoubleResult AcquireAngle(JigPromptAngleOptions options)
		{
			PromptDoubleResult r = Acquire(options, (string text, out double a) => ParseAngle(text, options.BasePoint, options.UseBasePoint, out a),
				(s, k, v) => new PromptDoubleResult(s, k, v), options.DefaultValue, v => null);
			LastResult = r;
			return r;
		}

		delegate bool Parser<T>(string text, out T value);

		static R Acquire<T, R>(JigPromptOptions options, Parser<T> parse, Func<PromptStatus, string, T, R> make, T none, Func<T, string> check)
		{
			while (true)
			{
				HostConsole.Write(options.Text());
				string answer = HostConsole.ReadAnswer();
				if (answer == null) return make(PromptStatus.Cancel, null, none);
				if (answer.Trim().Length == 0)
				{
					if ((options.UserInputControls & UserInputControls.NullResponseAccepted) != 0) return make(PromptStatus.None, "", none);
					continue;
				}
				Keyword k = options.Keywords.Match(answer);
				if (k != null) return make(PromptStatus.Keyword, k.GlobalName, none);
				T value;
				if (!parse(answer, out value)) { HostConsole.Write("Invalid input.\n"); continue; }
				string error = check(value);
				if (error != null) { HostConsole.Write(error + "\n"); continue; }
				return make(PromptStatus.OK, null, value);
			}
		}

		static string Check(double value, UserInputControls controls)
		{
			if (value == 0 && (controls & UserInputControls.NoZeroResponseAccepted) != 0) return "Value must not be zero.";
			if (value < 0 && (controls & UserInputControls.NoNegativeResponseAccepted) != 0) return "Value must be positive.";
			return null;
		}

		static bool ParseDistance(string text, Point3d basePoint, bool useBase, out double d)
		{
			Point3d p;
			if (useBase && Editor.TryParsePoint(text, out p))
			{
				d = Math.Sqrt((p.X - basePoint.X) * (p.X - basePoint.X) + (p.Y - basePoint.Y) * (p.Y - basePoint.Y) + (p.Z - basePoint.Z) * (p.Z - basePoint.Z));
				return true;
			}
			return double.TryParse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d);
		}

		static bool ParseAngle(string text, Point3d basePoint, bool useBase, out double a)
		{
			Point3d p;
			// A typed number is taken as degrees and turned into radians, measured
			// counterclockwise from the X axis. ANGBASE, ANGDIR and AUNITS are not consulted,
			// unlike AutoCAD's angle input.
			if (useBase && Editor.TryParsePoint(text, out p)) { a = Math.Atan2(p.Y - basePoint.Y, p.X - basePoint.X); return true; }
			if (!double.TryParse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out a)) return false;
			a = a * Math.PI / 180.0;
			return true;
		}
	}
}
