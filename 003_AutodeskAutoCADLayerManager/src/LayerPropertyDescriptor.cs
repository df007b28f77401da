/*
 * Gives layer grid property descriptors shared defaults. Values are typed as object on any
 * component, writable, never reset or serialized, and have no UI editor. Subclasses still supply
 * GetValue and SetValue. The null passed to the base constructor means no attributes.
 */
using System.ComponentModel;

namespace Autodesk.AutoCAD.LayerManager
{
    internal abstract class LayerPropertyDescriptor :
        PropertyDescriptor
    {
        public LayerPropertyDescriptor(string name)
            : base(name, null)
        {

        }

        public override System.Type ComponentType { get { return typeof(object); } }

        public override bool IsReadOnly { get { return false; } }

        public override System.Type PropertyType { get { return typeof(object); } }

        public override bool CanResetValue(object component) { return false; }

        public override void ResetValue(object component) { }

        public override bool ShouldSerializeValue(object component) { return false; }

        public override object GetEditor(System.Type editorBaseType) { return null; }
    }
}
