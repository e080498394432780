/*
 * Keeps eight small resize handles around one rectangle: ResetDotRect places them and makes the
 * helper visible, DrawSizeDots paints a dashed outline plus the handles, and PointInSizeDot
 * hit-tests a point and records the hit in selectRect, whose index also picks the matching entry
 * of cursors.
 */
using System.Drawing;
using System.Windows.Forms;

namespace FlowCtl
{
	internal class SizeDotsHelper
	{
		Rectangle rect;
		public bool visible;
		/// <summary>
		/// Handle order is 0 top-left, 1 left-middle, 2 bottom-left, 3 top-middle, 4 bottom-middle,
		/// 5 top-right, 6 right-middle, 7 bottom-right, and cursors uses the same indices.
		/// </summary>
		public Rectangle[] dotRects = new Rectangle[8];
		public Cursor[] cursors = new Cursor[]{Cursors.SizeNWSE,
												  Cursors.SizeWE,
												  Cursors.SizeNESW,
												  Cursors.SizeNS,
												  Cursors.SizeNS,
												  Cursors.SizeNESW,
												  Cursors.SizeWE,
												  Cursors.SizeNWSE
											  };
		const int DOT_WIDTH = 7;
		const int DOT_HEIGHT = 7;
		public int selectRect = -1;

		public SizeDotsHelper()
		{
		}

		public int PointInSizeDot(int x,int y)
		{
			// When hidden it returns -1 without touching selectRect, which keeps its previous
			// value.
			if(!this.visible) return -1;
			Point point = new Point(x,y);
			for(int i = 0; i < dotRects.Length; i++)
			{
				// Handles are checked in index order and the first hit wins.
				if(Util.PointInRect(this.dotRects[i],point))
				{
					this.selectRect = i;
					return i;
				}
			}
			this.selectRect = -1;
			return -1;
		}

		public void ResetDotRect(Rectangle rect)
		{
			this.visible = true;
			this.rect = rect;
			// 8个点的小矩形
			dotRects[0] = new Rectangle(rect.Left-DOT_WIDTH,
				rect.Top - DOT_HEIGHT,
				DOT_WIDTH, 
				DOT_HEIGHT);
			// Handles sit just outside rect, centred on edge midpoints; e.g. rect (10,20,30,40)
			// puts handle 1 at (3,36), since x = 10-7 and y = 20+(40-7)/2.
			dotRects[1] = new Rectangle(rect.Left-DOT_WIDTH,
				rect.Top+(rect.Height-DOT_HEIGHT)/2,
				DOT_WIDTH,
				DOT_HEIGHT);
			dotRects[2] = new Rectangle(rect.Left-DOT_WIDTH,
				rect.Top + rect.Height,
				DOT_WIDTH,
				DOT_HEIGHT);
			dotRects[3] = new Rectangle(rect.Left+(rect.Width-DOT_WIDTH)/2,
				rect.Top - DOT_HEIGHT,
				DOT_WIDTH,
				DOT_HEIGHT);
			dotRects[4] = new Rectangle(rect.Left+(rect.Width-DOT_WIDTH)/2,
				rect.Top + rect.Height,
				DOT_WIDTH,
				DOT_HEIGHT);
			dotRects[5] = new Rectangle(rect.Left + rect.Width,
				rect.Top - DOT_HEIGHT,
				DOT_WIDTH,
				DOT_HEIGHT);
			dotRects[6] = new Rectangle(rect.Left + rect.Width,
				rect.Top+(rect.Height-DOT_HEIGHT)/2,
				DOT_WIDTH,
				DOT_HEIGHT);
			dotRects[7] = new Rectangle(rect.Left + rect.Width,
				rect.Top + rect.Height,
				DOT_WIDTH,
				DOT_HEIGHT);
		}

		public void DrawSizeDots(Graphics g)
		{
			if(!this.visible)return;
			Pen pen;
			// 画虚线外框
			pen = new Pen(Color.Gray);
			pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot;
			g.DrawRectangle(pen,rect);
			pen = new Pen(Color.Black);
			System.Drawing.Brush brush = new SolidBrush(Color.White);
			// 画8个小矩形
			for(int i = 0; i <  dotRects.Length; i++)
			{
				g.FillRectangle(brush,dotRects[i]);
				g.DrawRectangle(pen,dotRects[i]);
			}
		}
	}
}
