// Stand-in for the DevExpress utility enums (DevExpress.Utils.DefaultBoolean, DevExpress.Data.ColumnSortOrder).
namespace DevExpress.Utils
{
	public enum DefaultBoolean
	{
		True,
		False,
		Default
	}
}

namespace DevExpress.Data
{
	public enum ColumnSortOrder
	{
		None,
		Ascending,
		Descending
	}
}
