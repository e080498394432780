/*
 * Holds SubFunc tiles in drawing order, hit-tests and unions their SizeDotRect areas (Rect grown 8
 * pixels per side), and tracks one selected tile, raising SubFuncChangedEvent when it changes.
 */
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace FlowCtl
{
	/// <summary>
	/// 子功能集合
	/// </summary>
	public class SubFuncCollection  : ArrayList
	{
		#region 成员-----------------------------------------------------------------
		internal SubFunc selectedSubFunc;
		#endregion

		#region 事件操作-----------------------------------------------------------
		internal event SubFuncChangedEventHandler SubFuncChangedEvent;
		#endregion

		#region 其它方法-----------------------------------------------------------
		/// <summary>
		/// 获取文件座标点上的SubFunc
		/// </summary>
		internal SubFunc PointInSubFunc(Point point)
		{
			// Scans from the end because later tiles are drawn over earlier ones, so the topmost
			// wins; edges count as inside, e.g. Rect (10,10,20,20) gives SizeDotRect (2,2,36,36),
			// which contains (38,38).
			for(int i=this.Count-1; i >=0; i--)
			{
				SubFunc subFunc = (SubFunc)this[i];
				Rectangle rect = subFunc.SizeDotRect;
				if(subFunc.dbStatus != ENU_DBStatus.Delete &&
					point.X >= rect.X && 
					point.X <= rect.X + rect.Width &&
					point.Y >= rect.Y && 
					point.Y <= rect.Y + rect.Height)
					return subFunc;
			}
			return null;
		}

		/// <summary>
		/// 删除SubFunc
		/// </summary>
		internal void RemoveSubFunc(SubFunc subFunc)
		{
			this.Remove(subFunc);
		}

		/// <summary>
		/// 返回区域
		/// </summary>
		internal Region GetSubFuncRegion()
		{
			Region region = new Region();
			region.MakeEmpty();
			// Tiles marked Delete are still included here, unlike in PointInSubFunc and
			// DrawSubFunc.
			foreach(SubFunc func in this)
			{
				region.Union(func.SizeDotRect);
			}
			return region;
		}

		internal void SelectSubFunc(SubFunc subFunc)
		{
			if(this.selectedSubFunc != subFunc)
			{
				SubFuncChangedEventArgs e = new SubFuncChangedEventArgs();
				e.oldSubFunc = this.selectedSubFunc;
				e.newSubFunc = subFunc;
				// The field is set before the event fires so handlers already see the new
				// selection; reselecting the current tile does nothing.
				this.selectedSubFunc = subFunc;
				if(SubFuncChangedEvent != null)
					SubFuncChangedEvent(this,e);
			}
		}
		#endregion

		#region 画图---------------------------------------------------------------
		internal void DrawSubFuncs(Graphics g)
		{
			foreach(SubFunc subFunc in this)
			{
				subFunc.DrawSubFunc(g);
			}
		}

		#endregion
	}
}
