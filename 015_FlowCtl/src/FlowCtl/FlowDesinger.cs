/*
 * A form that edits a flow diagram of function boxes and arrow images drawn on a picture box, with
 * a property grid showing the selected item. Mouse-down picks a box or a sizing dot and starts a
 * drag; each mouse-move turns the pointer change since the last event into a new rectangle and
 * repaints only the changed area. The grid's SelectedObject is the shared "current item" that
 * drag, delete, reorder and property edits all read. A group ID selects which set of boxes
 * LoadFromDB and SaveToDB read and write through a shared connection string.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using Pelbenor.PingTai.Properties;

namespace FlowCtl
{
    public partial class FlowDesinger : Form
    {

        /// <summary>
        /// The diagram items; always assign through the SubFuncCollection property so the change
        /// handler gets attached.
        /// </summary>
        private SubFuncCollection m_subFuncs;
	    /// <summary>
	    /// Group key passed to SubFuncData on both load and save.
	    /// </summary>
	    private int m_groupID ;

        private SizeDotsHelper sizeDotHelper;
        /// <summary>
        /// True only between a mouse-down on a box or sizing dot and the next mouse-up; gates the
        /// drag code in picFlow_MouseMove.
        /// </summary>
        private bool beginDrag = false;
        /// <summary>
        /// Pointer position at the last mouse-down or drag step, so each move applies only the
        /// movement since the previous event.
        /// </summary>
        private Point startPoint;

        private SubFuncCollection SubFuncCollection
        {
            get
            {
                return m_subFuncs;
            }
            set
            {
                m_subFuncs = value;
                // Each assignment adds a handler to the new collection, so item changes reported
                // by it trigger a partial repaint.
                m_subFuncs.SubFuncChangedEvent+=new SubFuncChangedEventHandler(subSystem_SubFuncChangedEvent);
            }
        }

        /// <summary>
        /// Repaints the union of the old and new item areas so both the vacated and the newly
        /// covered pixels are redrawn. Each area is grown by 8 pixels per side, e.g. (20,20,160,20)
        /// becomes (12,12,176,36).
        /// </summary>
        private void subSystem_SubFuncChangedEvent(object sender, SubFuncChangedEventArgs e)
        {
            Region rg = new Region();
            rg.MakeEmpty();
            if (e.newSubFunc != null)
            {
                Rectangle newRect = new Rectangle(e.newSubFunc.Rect.Left, e.newSubFunc.Rect.Top,e.newSubFunc.Rect.Width,e.newSubFunc.Rect.Height);
                newRect.Inflate(8,8);
                rg.Union(newRect);
            }

            if (e.oldSubFunc != null)
            {
                Rectangle oldRect = new Rectangle(e.oldSubFunc.Rect.Left, e.oldSubFunc.Rect.Top, e.oldSubFunc.Rect.Width, e.oldSubFunc.Rect.Height);
                oldRect.Inflate(8, 8);
                rg.Union(oldRect);
            }

            // Nothing is invalidated when the event carries neither item.
            if (e.oldSubFunc != null || e.newSubFunc != null)
                picFlow.Invalidate(rg);
        }

		/// <summary>
		/// Stores the connection string in the shared Util field before loading, because LoadFromDB
		/// and SaveToDB both read it from there.
		/// </summary>
		public FlowDesinger(int groupID,string connectionString)
		{
			InitializeComponent();

			m_groupID = groupID;
            Util.g_ConnectionString = connectionString;

			sizeDotHelper = new SizeDotsHelper();
			LoadFromDB();
		}

		/// <summary>
		/// Uses a caller-supplied collection without touching the database; a later save uses
		/// whatever connection string Util already holds.
		/// </summary>
		public FlowDesinger(int groupID,SubFuncCollection subFuncs)
		{
			InitializeComponent();

			m_groupID = groupID;

			sizeDotHelper = new SizeDotsHelper();
			this.SubFuncCollection = subFuncs;
		}

        /// <summary>
        /// New boxes start at (20,20), 160 by 20, and become the grid's selection so they can be
        /// edited at once.
        /// </summary>
        private void tlbAdd_Click(object sender, EventArgs e)
        {
            SubFunc subFunc = new SubFunc();
            subFunc.Name = "功能名称";
            subFunc.Rect = new Rectangle(20, 20, 160, 20);
            subFunc.TextFont = new Font("宋体", 10);
            subFunc.TextColor = Color.Black;
            subFunc.index = m_subFuncs.Count + 1;
            subFunc.Image = Resources.DefaultFunc;

            m_subFuncs.Add(subFunc);

            grid.SelectedObject = subFunc;

            picFlow.Invalidate(subFunc.Rect);
        }

        private void picFlow_Paint(object sender, PaintEventArgs e)
        {
            // Items are drawn first so the sizing dots end up painted over them.
            m_subFuncs.DrawSubFuncs(e.Graphics);

            sizeDotHelper.DrawSizeDots(e.Graphics);
        }

        private void FlowDesinger_Resize(object sender, EventArgs e)
        {
            try
            {
                // Keeps the grid below the toolbar; any exception during this layout is ignored.
                grid.Top = tool.Top + tool.Height;
                grid.Height = this.Height-tool.Height;
            }
            catch { }
        }

        /// <summary>
        /// A hit on a box takes priority over a hit on a sizing dot; either one starts a drag from
        /// the click point, while a miss ends dragging.
        /// </summary>
        private void picFlow_MouseDown(object sender, MouseEventArgs e)
        {
            //点击子功能
            SubFunc pointedsubFunc = m_subFuncs.PointInSubFunc(new Point(e.X, e.Y));
            if (pointedsubFunc != null)
            {
                m_subFuncs.SelectSubFunc(pointedsubFunc);
                grid.SelectedObject = pointedsubFunc;
                // Moves the sizing dots to the clicked box's rectangle.
                sizeDotHelper.ResetDotRect(pointedsubFunc.Rect);
                
                this.startPoint = new Point(e.X, e.Y);

                Console.WriteLine("startx:=" + this.startPoint.X + " starty:= " + this.startPoint.Y);
                beginDrag = true;
                return;
            }

            int dotIndex = sizeDotHelper.PointInSizeDot(e.X, e.Y);
            if (dotIndex!=-1)
            {
                beginDrag = true;
                this.startPoint = new Point(e.X, e.Y);
                return;
            }

            beginDrag = false;
        }

        private void picFlow_MouseMove(object sender, MouseEventArgs e)
        {
            // Dragging needs the left button and a mouse-down that hit something; otherwise the
            // pointer is only checked against the sizing dots to pick the cursor shape.
            if (e.Button == MouseButtons.Left && beginDrag)
            {
                // The item being dragged is the grid's current selection, not a separate field.
                SubFunc subFunc = (SubFunc)grid.SelectedObject;
                subFunc.Rect = this.CalcNewRectangle(e, subFunc);
                // Resetting the start point makes the next move's delta relative to this event.
                startPoint = new Point(e.X, e.Y);

                sizeDotHelper.ResetDotRect(subFunc.Rect);

                RePaintSubFunc(subFunc);
            }
            else
            {
                picFlow.Cursor = Cursors.Default;
                int dotIndex = sizeDotHelper.PointInSizeDot(e.X, e.Y);
                if (dotIndex!=-1)
                {
                    picFlow.Cursor = sizeDotHelper.cursors[dotIndex]; 
                }
            }
        }

        /// <summary>
        /// Returns the dragged rectangle: when selectRect is -1 the whole box moves by the pointer
        /// delta, otherwise the edges tied to that dot move.
        /// </summary>
        private Rectangle CalcNewRectangle(MouseEventArgs e,SubFunc subFunc)
        {
            Rectangle newRect = new Rectangle();
            Rectangle oldRect = subFunc.Rect;

            if (sizeDotHelper.selectRect == -1)
            {
                newRect.X = subFunc.Rect.X + (e.X - startPoint.X);
                newRect.Y = subFunc.Rect.Y + (e.Y - startPoint.Y);
                newRect.Width = subFunc.Rect.Width;
                newRect.Height = subFunc.Rect.Height;

                return newRect;
            }

            // Delta since the last mouse event; edges not tied to the dot stay fixed.
            int moveX = e.X - startPoint.X;
            int moveY = e.Y - startPoint.Y;

            switch (sizeDotHelper.selectRect)
            {
                // Left and top edges move, right and bottom stay: from (20,20,160,20) with a move
                // of (-5,-3), X=15, Y=17, Width=20+160-15=165, Height=20+20-17=23.
                case 0:
                    newRect.X = subFunc.Rect.X + moveX;
                    newRect.Y = subFunc.Rect.Y + moveY;
                    newRect.Width = subFunc.Rect.Left + subFunc.Rect.Width - newRect.X;
                    newRect.Height = subFunc.Rect.Top+ subFunc.Rect.Height - newRect.Y;
                    break;
                // Only the left edge moves; the right edge stays.
                case 1:
                    newRect.X = subFunc.Rect.X + moveX;
                    newRect.Y = subFunc.Rect.Y;
                    newRect.Width = subFunc.Rect.X + subFunc.Rect.Width - newRect.X;
                    newRect.Height = subFunc.Rect.Height;
                    break;
                // Left edge moves and height changes by moveY, since Y is unchanged.
                case 2:
                    newRect.X = subFunc.Rect.X + moveX;
                    newRect.Y = subFunc.Rect.Y;
                    newRect.Width = subFunc.Rect.X + subFunc.Rect.Width - newRect.X;
                    newRect.Height = subFunc.Rect.Top + subFunc.Rect.Height - newRect.Y+moveY;
                    break;
                // Only the top edge moves; the bottom edge stays.
                case 3:
                    newRect.X = subFunc.Rect.X;
                    newRect.Y = subFunc.Rect.Y + moveY;
                    newRect.Width = subFunc.Rect.Width;
                    newRect.Height = subFunc.Rect.Top + subFunc.Rect.Height - newRect.Y;
                    break;
                // Only the bottom edge moves.
                case 4:
                    newRect.X = subFunc.Rect.X;
                    newRect.Y = subFunc.Rect.Y;
                    newRect.Width = subFunc.Rect.Width;
                    newRect.Height = subFunc.Rect.Height + moveY;
                    break;
                // Top edge and right edge move; left and bottom stay.
                case 5:
                    newRect.X = subFunc.Rect.X;
                    newRect.Y = subFunc.Rect.Y + moveY;
                    newRect.Width = subFunc.Rect.Width + moveX;
                    newRect.Height = subFunc.Rect.Top + subFunc.Rect.Height - newRect.Y;
                    break;
                // Only the right edge moves.
                case 6:
                    newRect.X = subFunc.Rect.X;
                    newRect.Y = subFunc.Rect.Y;
                    newRect.Width = subFunc.Rect.Width + moveX;
                    newRect.Height = subFunc.Rect.Height;
                    break;
                // Right edge moves and height changes by moveY, since Y is unchanged.
                case 7:
                    newRect.X = subFunc.Rect.X;
                    newRect.Y = subFunc.Rect.Y;
                    newRect.Width = subFunc.Rect.Width + moveX;
                    newRect.Height = subFunc.Rect.Top+ subFunc.Rect.Height - newRect.Y + moveY;
                    break;
                default:
                    break;
            }
            // Rejects any result 8 pixels or less in width or height by returning the unchanged
            // rectangle.
            if (newRect.Width > 8 && newRect.Height > 8)
                return newRect;
            else
                return oldRect;
        }

        /// <summary>
        /// Invalidates both the current and the previous sizing-dot areas so no trace of the dots
        /// is left at the old position.
        /// </summary>
        private void RePaintSubFunc(SubFunc subFunc)
        {
            Region rg = new Region();
            rg.MakeEmpty();
            rg.Union(subFunc.SizeDotRect);
            rg.Union(subFunc.oldSizeDocRect);
            picFlow.Invalidate(rg);
        }

        private void propGrid_PropertyValueChanged(object s, PropertyValueChangedEventArgs e)
        {
            SubFunc subFunc = (SubFunc)grid.SelectedObject;
            if (subFunc != null)
                this.RePaintSubFunc(subFunc);
        }

        /// <summary>
        /// Ends the drag and refreshes the grid so it shows the rectangle values changed by
        /// dragging.
        /// </summary>
        private void picFlow_MouseUp(object sender, MouseEventArgs e)
        {
            beginDrag = false;
            grid.Refresh();
        }

        private void tlbDel_Click(object sender, EventArgs e)
        {
            this.DeleteSubFunc();
        }

		/// <summary>
		/// Asks for confirmation before acting on the grid's selection; the dot area is read first
		/// so it can be repainted after the change.
		/// </summary>
		private void DeleteSubFunc()
		{
			SubFunc subFunc = (SubFunc)grid.SelectedObject;
			if (subFunc!=null)
			{
				if (MessageBox.Show("是否删除功能[" + subFunc.Name + "]?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					grid.SelectedObject = null;

					Rectangle rect = subFunc.SizeDotRect;

					// An item with an empty ID is removed from the collection; any other item
					// stays in it, marked with the Delete status.
					if (subFunc.id==Guid.Empty)
					{
						m_subFuncs.Remove(subFunc);
					}
					else
					{
						subFunc.dbStatus = ENU_DBStatus.Delete;
					}

					picFlow.Invalidate(rect);
					sizeDotHelper.visible = false;
					beginDrag = false;
				}
			}
		}

        private void toolBefore_Click(object sender, EventArgs e)
        {
            BeforeSubFunc();
        }

        /// <summary>
        /// Moves the selected item to the end of the collection and renumbers every index from 0,
        /// so it ends with the highest index.
        /// </summary>
        private void BeforeSubFunc()
        {
            SubFunc subFunc = (SubFunc)grid.SelectedObject;
            if (subFunc!=null)
            {
                ArrayList tempArr = new ArrayList();
                tempArr.AddRange(m_subFuncs);
                m_subFuncs.Clear();

                int index = 0;
                foreach (SubFunc sFunc in tempArr)
                {
                    if (sFunc != subFunc)
                    {
                        sFunc.index = index++;
                        m_subFuncs.Add(sFunc);
                    }
                }

                subFunc.index = index;
                m_subFuncs.Add(subFunc);

                picFlow.Invalidate(subFunc.SizeDotRect);
            }
        }

        /// <summary>
        /// Moves the selected item to the front with index 0 and renumbers the rest from 1 in their
        /// current order.
        /// </summary>
        private void toolAfter_Click(object sender, EventArgs e)
        {
            SubFunc subFunc = (SubFunc)grid.SelectedObject;
            if (subFunc != null)
            {
                ArrayList tempArr = new ArrayList();
                tempArr.AddRange(m_subFuncs);
                m_subFuncs.Clear();

                int index = 0;
                subFunc.index = index++;
                m_subFuncs.Add(subFunc);

                foreach (SubFunc sFunc in tempArr)
                {
                    if (sFunc != subFunc)
                    {
                        sFunc.index = index++;
                        m_subFuncs.Add(sFunc);
                    }
                }

                picFlow.Invalidate(subFunc.SizeDotRect);
            }
        }

        /// <summary>
        /// KeyPreview is set, so Delete reaches this handler even when a child control has focus.
        /// </summary>
        private void FlowDesinger_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                this.DeleteSubFunc();
            }
        }

        private void toolSave_Click(object sender, EventArgs e)
        {
            SaveToDB();
        }

        /// <summary>
        /// Writes the whole collection for the current group over one connection opened for the
        /// call.
        /// </summary>
        private void SaveToDB()
        {
			using (SqlConnection conn = new SqlConnection(Util.g_ConnectionString))
			{
				conn.Open();

				SubFuncData sb = new SubFuncData(conn);
				sb.Save(this.SubFuncCollection, m_groupID);

				conn.Close();
			}
        }

        private void LoadFromDB()
        {
			using (SqlConnection conn = new SqlConnection(Util.g_ConnectionString))
			{
				conn.Open();

				// The property is assigned before filling so the change handler is attached to the
				// new collection.
				this.SubFuncCollection = new SubFuncCollection();

				SubFuncData sb = new SubFuncData(conn);
				this.SubFuncCollection.AddRange(sb.Load(m_groupID));
			}
        }

        /// <summary>
        /// One handler serves all eight arrow menu items: the clicked item's own image chooses the
        /// arrow.
        /// </summary>
        private void AddArrow(object sender, EventArgs e)
        {
            AddArrow(((ToolStripMenuItem)sender).Image);
        }

        /// <summary>
        /// Arrows are image-only items whose rectangle is sized to the image, placed at (20,20).
        /// </summary>
        private void AddArrow(Image image)
        {
            SubFunc subFunc = new SubFunc();
            subFunc.Name = "做箭头";
            subFunc.TextFont = new Font("宋体", 10);
            subFunc.TextColor = Color.Black;
            subFunc.index = m_subFuncs.Count + 1;
            subFunc.Image = image;
            subFunc.Rect = new Rectangle(20, 20, subFunc.Image.Width, subFunc.Image.Height);
            subFunc.Type = ENU_FuncType.imageOnly;
            subFunc.Cursor = Cursors.Default;

            m_subFuncs.Add(subFunc);

            grid.SelectedObject = subFunc;

            picFlow.Invalidate(subFunc.Rect);
        }
    }
}
