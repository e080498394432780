using System;
using System.Drawing;
using System.Windows.Forms;

namespace FlowCtl
{
	/// <summary>
	/// Shared state and small helpers of the flow designer: the connection string the designer and
	/// the show control work on, the hit test of the size dots, and the cursor list whose indices
	/// t_subFunc.FCursor stores.
	/// </summary>
	public class Util
	{
		/// <summary>
		/// Set by FlowDesinger(groupID, connectionString) and FlowShow.LoadFromDB; read by SaveToDB,
		/// LoadFromDB and the menu selector.
		/// </summary>
		public static string g_ConnectionString = "";

		/// <summary>
		/// The cursors a tile can take, in the order of the Cursors class; a tile's cursor is saved
		/// as its index here (FCursor) and read back as cursors[FCursor].
		/// </summary>
		public static Cursor[] cursors = new Cursor[]{Cursors.AppStarting,
													   Cursors.Arrow,
													   Cursors.Cross,
													   Cursors.Default,
													   Cursors.Hand,
													   Cursors.Help,
													   Cursors.HSplit,
													   Cursors.IBeam,
													   Cursors.No,
													   Cursors.NoMove2D,
													   Cursors.NoMoveHoriz,
													   Cursors.NoMoveVert,
													   Cursors.PanEast,
													   Cursors.PanNE,
													   Cursors.PanNorth,
													   Cursors.PanNW,
													   Cursors.PanSE,
													   Cursors.PanSouth,
													   Cursors.PanSW,
													   Cursors.PanWest,
													   Cursors.SizeAll,
													   Cursors.SizeNESW,
													   Cursors.SizeNS,
													   Cursors.SizeNWSE,
													   Cursors.SizeWE,
													   Cursors.UpArrow,
													   Cursors.VSplit,
													   Cursors.WaitCursor
												   };

		/// <summary>
		/// Index of the cursor in cursors; a cursor not in the list is saved as Default, so the
		/// stored index always stays within the array.
		/// </summary>
		public static int GetCursorIndex(Cursor cursor)
		{
			int index = Array.IndexOf(cursors, cursor);
			return index != -1 ? index : Array.IndexOf(cursors, Cursors.Default);
		}

		/// <summary>
		/// True when the point lies in the rectangle, edges included (as SubFuncCollection.PointInSubFunc
		/// counts them).
		/// </summary>
		public static bool PointInRect(Rectangle rect, Point point)
		{
			return point.X >= rect.X && point.X <= rect.X + rect.Width &&
				point.Y >= rect.Y && point.Y <= rect.Y + rect.Height;
		}
	}
}
