/*
 * PromptTypeOptions selects which input UnderlayAttachJig's Sampler acquires: insertion point,
 * scale or rotation.
 */
namespace Autodesk.AutoCAD.Underlay
{
   internal enum ClipJigState
   {        
        FirstPoint,
        Rectangle,
        Rectangle2nd,
        Polygon,
        Done
   }

   internal enum PromptTypeOptions
   {
       InsertionPoint,
       ScaleFactor,
       RotationFactor
   }
}
