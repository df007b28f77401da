/*
 * Gives the product component grid a state type of its own. Each context gets
 * PVProductComponentGridState, and that state's Reset rebuilds the grid with exactly two fixed
 * column keys. The provider also holds a component that callers can get and set.
 */
using System;


namespace Connectivity.AutoCAD.Forms
{
    public class PVProductComponentPropertyProvider : Explorer.Component.ProductComponentPropertyProvider
    {
        private Explorer.Component.ProductComponent m_component;
        public PVProductComponentPropertyProvider(string name) : base(name)
        {
        }
       
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "The lifecycle of this object is controlled by the grid control into which the state is eventually loaded. Since we are just passing the type, there is nothing for us to dispose here.")]
        public Type GetPersistentGridStateType(string context)
        {
            // The context argument is ignored, so every context gets the same state type.
            return typeof(PVProductComponentGridState);
        }

        public Explorer.Component.ProductComponent Component
        {
            get { return m_component; }
            set { m_component = value; }
        }
    }

    public class PVProductComponentGridState : Explorer.Component.ProductComponentGridState
    {
        public PVProductComponentGridState()
        {
        }

        /// <summary>
        /// Reset the persistent grid state.
        /// </summary>
        public override void Reset()
        {
            base.Reset();

            // Clearing the columns after base.Reset means that only the two columns added below
            // remain, whatever the base restored.
            this.Columns.Clear();
            this.Columns.Add("Component!2!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar");
            this.Columns.Add("Quantity!E31905A7-D4FF-4981-99AF-1E97276025F9!string");
            // Metadata and default column properties are reset only once the new column list is in
            // place.
            this.ResetMetaData();
            this.SetDefaultColumnProperties();
        }
    }
}
