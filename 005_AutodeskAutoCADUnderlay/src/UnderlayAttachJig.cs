/*
 * Drags an UnderlayReference into place, one stage per drag. PromptType picks the stage, so a
 * caller sets it before each drag. Sampler acquires a point, distance or angle for that stage and
 * stores it in a property. Update then writes the normal, rotation, scale and position onto the
 * entity. At the scale and rotation prompts, Enter falls back to the defaults given to the
 * constructor. The UNITS keyword at the scale prompt lets the user change the drawing's Insunits.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using System.Text;

namespace Autodesk.AutoCAD.Underlay
{
    internal class UnderlayAttachJig : EntityJig
    {
        /// <summary>
        /// Starts at unit scale, so Update's X guard passes while the insertion point is dragged
        /// before any scale has been picked.
        /// </summary>
        private Scale3d m_scaleFactor = new Scale3d(1.0);
        private double m_rotationFactor;
        private Point3d m_insertionPt = Point3d.Origin;
        /// <summary>
        /// Defaults to InsertionPoint, the first enum member, until a caller changes PromptType.
        /// </summary>
        private PromptTypeOptions m_prompt;

        // Default scale for the object
        private double m_defaultRotation;
        /// <summary>
        /// Gives the scale prompt its default distance, which is only the X component, and is
        /// copied whole into ScaleFactor when Enter is pressed.
        /// </summary>
        private Scale3d m_defaultScale;
        // Conversor de unidades
        private double m_conversionFactor;
        
        public double UnitsConversionFactor {
            get { return m_conversionFactor; }
            set { m_conversionFactor = value; }
        }

        public Scale3d DefaultScale {
            get { return m_defaultScale; }
            set { m_defaultScale = value; }
        }

        public PromptTypeOptions PromptType {
            get { return m_prompt; }
            set { m_prompt = value; }
        }

        public Point3d InsertionPoint
        {
            get { return m_insertionPt; }
            set { m_insertionPt = value; }
        }

        public Scale3d ScaleFactor
        {
            get { return m_scaleFactor; }
            set { m_scaleFactor = value; }
        }

        public double RotationFactor
        {
            get { return m_rotationFactor; }
            set { m_rotationFactor = value; }
        }

        /// <summary>
        /// The base constructor makes the underlay the jig's Entity, which Update casts back; the
        /// two defaults are fixed for the jig's lifetime.
        /// </summary>
        public UnderlayAttachJig(UnderlayReference underlay, Scale3d defaultScale, double defaultRotation) : base(underlay) {
            m_defaultScale = defaultScale;
            m_defaultRotation = defaultRotation;
        }

        /// <summary>
        /// Offers the nine unit keywords, preselects the one matching the drawing's current
        /// Insunits, and writes the chosen unit back to the database.
        /// </summary>
        private void PromptUnits() {
            Autodesk.AutoCAD.EditorInput.Editor editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor;
            Autodesk.AutoCAD.EditorInput.PromptKeywordOptions opt = new PromptKeywordOptions("\n" + LocalResources.GetString("IDS_UNITSPROMPT"), "MM CM M KM IN FT YD MI UL");
            Autodesk.AutoCAD.DatabaseServices.Database db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database;
            switch (db.Insunits) {
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters:
                    opt.Keywords.Default = "MM";
                    break;
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Centimeters:
                    opt.Keywords.Default = "CM";
                    break;
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Meters:
                    opt.Keywords.Default = "M";
                    break;
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Kilometers:
                    opt.Keywords.Default = "KM";
                    break;
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches:
                    opt.Keywords.Default = "IN";
                    break;
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Feet:
                    opt.Keywords.Default = "FT";
                    break;
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Yards:
                    opt.Keywords.Default = "YD";
                    break;
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Miles:
                    opt.Keywords.Default = "MI";
                    break;
                case Autodesk.AutoCAD.DatabaseServices.UnitsValue.Undefined:
                    opt.Keywords.Default = "UL";
                    break;
                // Any UnitsValue not listed above preselects inches.
                default:
                    opt.Keywords.Default = "IN";
                    break;
            }
            Autodesk.AutoCAD.EditorInput.PromptResult res = editor.GetKeywords(opt);
            // Only an OK result writes Insunits; a cancelled prompt leaves the drawing's units as
            // they were.
            if (res.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK) {
                switch (res.StringResult) {
                    case "MM":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Millimeters;
                        break;
                    case "CM":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Centimeters;
                        break;
                    case "M":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Meters;
                        break;
                    case "KM":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Kilometers;
                        break;
                    case "IN":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Inches;
                        break;
                    case "FT":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Feet;
                        break;
                    case "YD":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Yards;
                        break;
                    case "MI":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Miles;
                        break;
                    case "UL":
                        db.Insunits = Autodesk.AutoCAD.DatabaseServices.UnitsValue.Undefined;
                        break;
                    // A string outside the nine keywords leaves Insunits unchanged.
                    default: break;
                }
            }
        }


        /// <summary>
        /// Rebuilds the entity from all four stored values on every pass, whatever the current
        /// stage, so earlier choices stay applied while later ones are dragged.
        /// </summary>
        protected override bool Update()
        {
            // Rejects a scale whose X is below 1e-10, including zero and negatives, and returns
            // false without touching the entity; for example X = 0 is refused while X = 0.5 goes
            // through.
            if (ScaleFactor.X < 1e-10) {
                return false;
            }
            Vector3d xAxis = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.Ucsxdir;
            Vector3d yAxis = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.Ucsydir;
            UnderlayReference underlay = (UnderlayReference)Entity;
            
            // The cross product of the UCS X and Y directions is the UCS Z axis, so the underlay
            // lies flat in the current UCS plane.
            underlay.Normal = xAxis.CrossProduct( yAxis );
            underlay.Rotation = RotationFactor;
            underlay.ScaleFactors = ScaleFactor;
            underlay.Position = InsertionPoint;
            
            return true;
        }

        /// <summary>
        /// Acquires input only for the stage in m_prompt and always reports SamplerStatus.OK,
        /// whatever the prompt returned.
        /// </summary>
        protected override Autodesk.AutoCAD.EditorInput.SamplerStatus Sampler(Autodesk.AutoCAD.EditorInput.JigPrompts prompts)
        {
            switch (m_prompt) {
                case PromptTypeOptions.InsertionPoint:
                    Autodesk.AutoCAD.EditorInput.JigPromptPointOptions pointopts;
                    pointopts = new JigPromptPointOptions("\n" + LocalResources.GetString ("IDS_SPECIFYINSERTION"));
                    // A space or empty Enter may end the point prompt; on any non-OK status the
                    // previous insertion point is kept.
                    pointopts.UserInputControls |= UserInputControls.AnyBlankTerminatesInput | UserInputControls.NullResponseAccepted;
                    PromptPointResult perns;
                    perns = prompts.AcquirePoint(pointopts);
                    if (perns.Status == Autodesk.AutoCAD.EditorInput.PromptStatus.OK) {
                        InsertionPoint = perns.Value;
                    }
                    break;
                case PromptTypeOptions.ScaleFactor:
                    Autodesk.AutoCAD.EditorInput.JigPromptDistanceOptions distOpts;
                    // Registers UNITS as the keyword that this distance prompt accepts in place of
                    // a number.
                    distOpts = new JigPromptDistanceOptions("\n" + LocalResources.GetString("IDS_SPECIFYSCALE"), "UNITS");
                    distOpts.Cursor = CursorType.RubberBand;
                    // The distance is measured from the insertion point with a rubber band, so the
                    // insertion stage must run first for the base to be meaningful.
                    distOpts.BasePoint = InsertionPoint;
                    distOpts.UseBasePoint = true;
                    distOpts.DefaultValue = m_defaultScale.X;
                    // Typed zero or negative distances are refused here, on top of Update's guard
                    // on a tiny X scale.
                    distOpts.UserInputControls |= UserInputControls.AnyBlankTerminatesInput | UserInputControls.NoNegativeResponseAccepted | UserInputControls.NoZeroResponseAccepted | UserInputControls.NullResponseAccepted | UserInputControls.GovernedByOrthoMode;
                    PromptDoubleResult distRes;

                    distRes = prompts.AcquireDistance(distOpts);
                    if (distRes.Status == PromptStatus.OK) {
                        // The distance becomes a uniform scale; a cursor 2.5 units from the
                        // insertion point gives Scale3d(2.5) on X, Y and Z.
                        ScaleFactor = new Scale3d(distRes.Value);
                    }
                    else if (distRes.Status == PromptStatus.None) { // Enter 
                        ScaleFactor = m_defaultScale;
                    }
                    else if (distRes.Status == PromptStatus.Keyword) { // UNITS
                        PromptUnits();
                    }

                    break;
                case PromptTypeOptions.RotationFactor:
                    Autodesk.AutoCAD.EditorInput.JigPromptAngleOptions rotOpts;
                    rotOpts = new JigPromptAngleOptions("\n" + LocalResources.GetString("IDS_SPECIFYROT"));

                    rotOpts.BasePoint = InsertionPoint;
                    rotOpts.Cursor = CursorType.RubberBand;
                   
                    rotOpts.UseBasePoint = true;
                    // The same default rotation is shown at the prompt and applied when Enter is
                    // pressed.
                    rotOpts.DefaultValue = m_defaultRotation;
                    // Unlike the scale prompt, there is no zero or negative filter and no
                    // blank-terminates flag, so a zero angle is a valid answer.
                    rotOpts.UserInputControls |= UserInputControls.NullResponseAccepted | UserInputControls.GovernedByOrthoMode;
                    
                    PromptDoubleResult rotRes;
                    rotRes = prompts.AcquireAngle(rotOpts);

                    if (rotRes.Status == PromptStatus.OK) {
                        // The acquired angle is used as-is as the underlay rotation, measured
                        // about the insertion point.
                        RotationFactor = rotRes.Value;
                    }
                    else if (rotRes.Status == PromptStatus.None) { // Enter 
                        RotationFactor = m_defaultRotation;
                    }
                    break;
            }
            return SamplerStatus.OK;
        }
    }
}
