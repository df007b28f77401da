using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Underlay
{
	/// <summary>
	/// The outcome of AttachDwf/AttachDgn: the new reference's id, or ObjectId.Null when nothing
	/// was attached.
	/// </summary>
	public class PromptAttachResult
	{
		private ObjectId m_id;

		public PromptAttachResult()
		{
			m_id = ObjectId.Null;
		}

		public PromptAttachResult(ObjectId id)
		{
			m_id = id;
		}

		public ObjectId ObjectId
		{
			get { return m_id; }
		}

		public bool Attached
		{
			get { return !m_id.IsNull; }
		}
	}
}
