using System;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace FlowCtl
{
	public class SubFuncClickEventArgs
	{
		public SubFunc subFunc;
	}
	
	/// <summary>
	/// 子功能
	/// </summary>
	[DefaultProperty("Name")]
	public class SubFunc
	{
		// 类型
		ENU_FuncType type = ENU_FuncType.vertical;
		// 绘画
		private String name;
		private Image image;
		private Rectangle rect;
		private Font textFont;
		private Color textColor;
		private Cursor cursor = Cursors.Hand;
		private String param = "";

		#region 属性操作方法----------------------------------------------------------
		/// <summary>
		/// Type
		/// </summary>
		[DescriptionAttribute("功能的类型"), CategoryAttribute("基本")]
		public ENU_FuncType Type
		{
			get
			{
				return this.type;
			}
			set
			{
				this.type = value;
			}
		}
		public Rectangle SizeDotRect
		{
			get
			{
				Rectangle rect = this.Rect;
				rect.Inflate(8,8);
				return rect;
			}
		}
		/// <summary>
		/// Name
		/// </summary>
		[DescriptionAttribute("设置功能文字"), CategoryAttribute("基本")]
		public String Name
		{
			get
			{
				return this.name;
			}
			set
			{
				this.name = value;
				this.dbStatus = ENU_DBStatus.Update;
			}
		}

		/// <summary>
		/// Image
		/// </summary>
		[DescriptionAttribute("设置功能图片"), CategoryAttribute("基本")]
		public Image Image
		{
			get
			{
				return this.image;
			}
			set
			{
				this.image = value;
				this.dbStatus = ENU_DBStatus.Update;
			}
		}
		
		/// <summary>
		/// Rect
		/// </summary>
		[DescriptionAttribute("设置功能大小"), CategoryAttribute("基本")]
		public Rectangle Rect
		{
			get
			{
				return this.rect;
			}
			set
			{
				this.oldSizeDocRect = this.SizeDotRect;
				this.rect = value;
				this.dbStatus = ENU_DBStatus.Update;
			}
		}

		/// <summary>
		/// TextFont
		/// </summary>
		[DescriptionAttribute("设置文字字体"), CategoryAttribute("基本")]
		public Font TextFont
		{
			get
			{
				return this.textFont;
			}
			set
			{
				this.textFont = value;
				this.dbStatus = ENU_DBStatus.Update;
			}
		}

		/// <summary>
		/// TextColor
		/// </summary>
		[DescriptionAttribute("设置文字颜色"), CategoryAttribute("基本")]
		public Color TextColor
		{
			get
			{
				return this.textColor;
			}
			set
			{
				this.textColor = value;
				this.dbStatus = ENU_DBStatus.Update;
			}
		}

		/// <summary>
		/// 光标
		/// </summary>
		[DescriptionAttribute("设置光标形状"), CategoryAttribute("基本")]
		public Cursor Cursor
		{
			get
			{
				return this.cursor;
			}
			set
			{
				this.cursor = value;
				this.dbStatus = ENU_DBStatus.Update;
			}
		}

		/// <summary>
		/// 参数
		/// </summary>
		[DescriptionAttribute("设置自定义调用参数"), CategoryAttribute("基本")]
		public String Parameter
		{
			get
			{
				return null==this.param ? "" : this.param;
			}
			set
			{
				this.param = value;
				this.dbStatus = ENU_DBStatus.Update;
			}
		}

		int menuID = 0;
		/// <summary>
		/// 菜单标识
		/// </summary>
		[
#if !COMPACT_FRAMEWORK
		Editor(typeof(SysMenuSelector),typeof(UITypeEditor)),
#endif
		DescriptionAttribute("设置对应的菜单"), CategoryAttribute("基本")
		]
		public int MenuID
		{
			get
			{
				return this.menuID;
			}
			set
			{
				this.menuID = value;
			}
		}

		#endregion

		#region 绘画------------------------------------------------------------------
		internal void DrawSubFunc(Graphics g)
		{
			if(this.dbStatus == ENU_DBStatus.Delete) return;
			Rectangle imageRect =new Rectangle();
			if(this.image!=null && this.type != ENU_FuncType.textOnly)
			{
				switch(this.type)
				{
					case ENU_FuncType.normal:
					case ENU_FuncType.imageOnly:
						imageRect = this.rect;
						break;
					case ENU_FuncType.horizontal:
						imageRect.X = this.rect.X;
						imageRect.Y = this.rect.Y;
						imageRect.Width = this.image.Width < this.rect.Width ? this.image.Width : this.rect.Width;
						imageRect.Height = this.image.Height < this.rect.Height ? this.image.Height : this.rect.Height;
						imageRect.Y = this.rect.Y + (this.rect.Height-imageRect.Height)/2;
						break;
					case ENU_FuncType.vertical:
						imageRect.X = this.rect.X;
						imageRect.Y = this.rect.Y;
						imageRect.Width = this.image.Width < this.rect.Width ? this.image.Width : this.rect.Width;
						imageRect.Height = this.image.Height < this.rect.Height ? this.image.Height : this.rect.Height;
						imageRect.X = this.rect.X + (this.rect.Width-imageRect.Width)/2;
						break;
				}
				GraphicsUtil.DrawTransparentImage(g,this.image,imageRect.Left,imageRect.Top,imageRect.Width,imageRect.Height);
			}

			if(this.name != null && this.name.Length > 0 && this.type != ENU_FuncType.imageOnly)
			{
				SizeF nameSize = g.MeasureString(this.name,this.textFont);
				Rectangle strRect = new Rectangle();
				switch(this.type)
				{
					case ENU_FuncType.horizontal:
						strRect.X = this.rect.X + imageRect.Width;
						strRect.Y = this.rect.Y;
						strRect.Width = this.rect.Width - imageRect.Width;
						strRect.Height = this.rect.Height;
						break;
					case ENU_FuncType.normal:
					case ENU_FuncType.textOnly:
						strRect = this.rect;
						break;
					case ENU_FuncType.vertical:
						strRect.X = this.rect.X;
						strRect.Y = this.rect.Y + imageRect.Height;
						strRect.Width = this.rect.Width;
						strRect.Height = this.rect.Height - imageRect.Height;
						break;
				}
				StringFormat sf = new StringFormat();
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
				g.DrawString(this.name,this.textFont,new SolidBrush(this.textColor),strRect,sf);
			}
		}
		#endregion

		#region 数据----------------------------------------------------------------
		internal ENU_DBStatus dbStatus;
		public Rectangle oldSizeDocRect;
		public int index;
		public Guid id = Guid.Empty;
		// FlowShow.ShowFlow puts the tile's menu row (FMenuID, FTempID, FName) here for AEvHeadLabelClick.
		public object tag;
		#endregion
	}

	#region 功能类型------------------------------------------------------------
	public enum ENU_FuncType
	{
		normal		= 0,
		imageOnly	= 1,
		textOnly	= 2,
		vertical	= 3,
		horizontal	= 4,
	}
	#endregion

	#region 数据状态---------------------------------------------------------------
	internal enum ENU_DBStatus
	{
		NoChanged	= 0,
		Update		= 1,
		Delete		= 2
	}
	#endregion
}
