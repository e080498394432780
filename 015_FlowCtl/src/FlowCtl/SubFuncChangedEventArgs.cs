/*
 * Event data holding the previously and newly selected SubFunc, raised by
 * SubFuncCollection.SelectSubFunc on a change.
 */
using System.Windows.Forms;

namespace FlowCtl
{
	/// <summary>
	/// Desc:子功能选择事件
	/// </summary>
	internal delegate void SubFuncChangedEventHandler(object sender,SubFuncChangedEventArgs e);
	
	internal class SubFuncChangedEventArgs
	{
		public SubFunc oldSubFunc;
		public SubFunc newSubFunc;
	}
}
