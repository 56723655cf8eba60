/*
 * A gradient-filled button control for Windows Forms, with its own painting and a small designer
 * class. Mouse and keyboard handlers move a private state between Normal, MouseOver and Clicked.
 * OnPaint reads that state to pick the colors and shape. Keyboard, mnemonic and PerformClick paths
 * all set the Clicked state first, paint at once, raise Click, and then return to Normal. This
 * order matters because OnClick only passes the event on while the state is Clicked. The designer
 * class hides image, alignment and a few other inherited properties from the property grid.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;
using System.ComponentModel;
using System.Security.Permissions;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.Threading;

namespace ColorButton
{
	/// <summary>
	/// DefaultEvent makes a designer double-click create a Click handler, and ToolboxBitmap reuses
	/// the standard Button icon for the toolbox.
	/// </summary>
	[DefaultEvent("Click"),Designer(typeof(ColorButtonDesigner)), Description("Color Button Control"), DefaultProperty("Text"), ToolboxBitmap(typeof(Button))]
	public class ColorButton : ButtonBase, IButtonControl
	{
		
		#region "Members"

		/// <summary>
		/// Only values defined in the DialogResult enum ever reach this field; the DialogResult
		/// setter drops any other value.
		/// </summary>
		private DialogResult _dialogResult = DialogResult.None;
		private bool _showFocus = true;
		/// <summary>
		/// Set through the Enabled property. When false, painting uses the disabled look and the
		/// mouse handlers do nothing.
		/// </summary>
		private bool _Active = true;
		/// <summary>
		/// Shared by every DrawString call in OnPaint. The Alt key handlers switch its HotkeyPrefix
		/// to show or hide the mnemonic underline.
		/// </summary>
		private StringFormat _hotkeyFmt;

		/// <summary>
		/// Picks which color set and shape OnPaint uses. OnClick also checks it before passing
		/// Click to the base class.
		/// </summary>
		private _States _State = _States.Normal;
		private GradientStyles _GradientStyle = GradientStyles.Vertical;
		private ButtonStyles _ButtonStyle = ButtonStyles.RoundedCorners;
		private SmoothingQualities _SmoothingQuality = SmoothingQualities.AntiAlias;
		private Color _NormalBorderColor = Color.Navy;
		private Color _NormalColorA = System.Drawing.Color.WhiteSmoke;
		private Color _NormalColorB = System.Drawing.Color.White;
		private Color _HoverBorderColor = System.Drawing.Color.FromArgb(229, 151, 0);
		private Color _HoverColorA = System.Drawing.Color.White;
		private Color _HoverColorB = System.Drawing.Color.WhiteSmoke;
		private int _BorderWidth = 1;
		private int _Curvature = 3;
		private CornerCurveStyle _CurveStyle = CornerCurveStyle.All;
		private BorderStyle _BorderStyle = BorderStyle.None;

		#endregion


		#region "Enums"

		/// <summary>
		/// Normal uses the Normal colors. MouseOver uses the Hover colors. Clicked uses either a
		/// pressed gradient or a flat grey fill, depending on ButtonStyle.
		/// </summary>
		private enum _States
		{
			Normal = 0,
			MouseOver = 1,
			Clicked = 2
		}

		public enum GradientStyles
		{
			Horizontal = 0,
			Vertical = 1,
			ForwardDiagonal = 2,
			BackwardDiagonal = 3
		}

		public enum ButtonStyles
		{
			Rectangle = 0,
			Ellipse = 1,
			RoundedCorners = 2
		}

		public enum SmoothingQualities
		{
			None = 0,
			HighSpeed = 1,
			AntiAlias = 2,
			HighQuality = 3
		}

		/// <summary>
		/// The named values are every combination of the four corner bits, so 3 is
		/// TopLeft|TopRight. DrawRoundRect and DrawHoverBorder only tell None apart from any other
		/// value.
		/// </summary>
		[Flags]
		public enum CornerCurveStyle
		{
			None = 0,
	
			TopLeft = 1,
			TopRight = 2,
			TopLeft_TopRight = 3,
	
			BottomLeft = 4,
			TopLeft_BottomLeft = 5,
			TopRight_BottomLeft = 6,
			TopLeft_TopRight_BottomLeft = 7,
	
			BottomRight = 8,
			BottomRight_TopLeft = 9,
			BottomRight_TopRight = 10,
			BottomRight_TopLeft_TopRight = 11,
	
			BottomRight_BottomLeft = 12,
			BottomRight_TopLeft_BottomLeft = 13,
			BottomRight_TopRight_BottomLeft = 14,
			All = 15
		}

		#endregion


		#region "New subs"

		public ColorButton()
		{
			this.Size = new Size(200, 40);
			// ResizeRedraw repaints the button on every resize, and AllPaintingInWmPaint with
			// DoubleBuffer draws off-screen to cut flicker. UserMouse leaves mouse handling to the
			// overrides below, and SupportsTransparentBackColor allows a BackColor with alpha.
			this.SetStyle((((((ControlStyles.ResizeRedraw | ControlStyles.Selectable) 
				| ControlStyles.UserMouse) 
				| ControlStyles.SupportsTransparentBackColor) 
				| ControlStyles.AllPaintingInWmPaint) 
				| ControlStyles.DoubleBuffer), true);

			_dialogResult = DialogResult.None;
			_showFocus = true;
			_hotkeyFmt = new StringFormat();
			// Hide keeps the ampersand out of the drawn caption and shows no underline until Alt
			// is pressed.
			_hotkeyFmt.HotkeyPrefix = HotkeyPrefix.Hide;
			_hotkeyFmt.Alignment = StringAlignment.Near;
		}

		#endregion


		#region "Overrides"

		protected override bool ProcessMnemonic(char charCode)
		{
			// Only the first ampersand counts, and it needs at least one character after it. For
			// Text "&Save", the index is 0, the mnemonic is 'S', and Alt+s matches because both
			// sides are lowercased.
			int indexOfMnemonic = base.Text.IndexOf("&");

			if (indexOfMnemonic > -1 && indexOfMnemonic < base.Text.Length - 1)
			{
				char mnemonic = base.Text.ToCharArray()[indexOfMnemonic + 1];
				if (System.Char.ToLower(mnemonic) == System.Char.ToLower(charCode))
				{
					_State = _States.Clicked;
					// Invalidate only queues a repaint, so OnPaint is also called directly on a
					// window Graphics. That way the pressed look is on screen before the Click
					// handlers run.
					Invalidate();
					using (Graphics g = Graphics.FromHwnd(Handle)) OnPaint(new PaintEventArgs(g, ClientRectangle));

					this.OnClick(EventArgs.Empty);
					// The brief pause keeps the pressed look visible. OnMouseLeave then resets the
					// state to Normal and queues a normal repaint.
					Thread.Sleep(50);

					this.OnMouseLeave(EventArgs.Empty);

					return true;
				}
			}

			return false;
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
	
			// Keys.Menu is the Alt key. While it is held, the mnemonic underline is shown if
			// keyboard cues are enabled. Otherwise HotkeyPrefix.None is used, which draws the
			// ampersand as a plain character.
			if (e.KeyCode == System.Windows.Forms.Keys.Menu)
			{
				if (this.ShowKeyboardCues)
				{
					_hotkeyFmt.HotkeyPrefix = HotkeyPrefix.Show;
				}
				else
				{
					_hotkeyFmt.HotkeyPrefix = HotkeyPrefix.None;
				}
			Invalidate();
			}
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			base.OnKeyUp(e);
	
			// Releasing Alt hides the underline again, which mirrors OnKeyDown.
			if (e.KeyCode == System.Windows.Forms.Keys.Menu)
			{
				if (this.ShowKeyboardCues)
				{
					_hotkeyFmt.HotkeyPrefix = HotkeyPrefix.Hide;
				}
				else
				{
					_hotkeyFmt.HotkeyPrefix = HotkeyPrefix.None;
				}
			Invalidate();
			}
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			base.OnKeyPress(e);
			// Key clicks work only while ShowFocus is true. Setting ShowFocus to false also takes
			// the button out of the tab order.
			if (this.ShowFocus == true)
			{
				if (e.KeyChar == ' ' || e.KeyChar == '\n')
				{
					_State = _States.Clicked;
					Invalidate();
					// Same synchronous paint, Click and reset sequence as ProcessMnemonic, with a
					// shorter pause.
					using (Graphics g = Graphics.FromHwnd(Handle)) OnPaint(new PaintEventArgs(g, ClientRectangle));

					this.OnClick(EventArgs.Empty);
					Thread.Sleep(25);

					this.OnMouseLeave(EventArgs.Empty);
				}
			}
		}

		protected override void OnPaintBackground(System.Windows.Forms.PaintEventArgs pevent)
		{
			// Fills only the clip rectangle. OnPaint also calls this itself, so every paint starts
			// from BackColor.
			Rectangle r = pevent.ClipRectangle;
			SolidBrush b = new SolidBrush(this.BackColor);
			pevent.Graphics.FillRectangle(b, r);
			b.Dispose();
		}

		#endregion


		#region "Properities"

		[Category("ColorButton"),DefaultValue(typeof(System.Drawing.Color), "System.Drawing.SystemColors.Control"), Description("Background Color for button")]
		public override Color BackColor
		{
			get
			{
				return base.BackColor;
			}
			set
			{
				base.BackColor = value;
			}
		}

		[Category("ColorButton"), Description("Smoothing Quality")]
		public SmoothingQualities SmoothingQuality
		{
			get
			{
				return _SmoothingQuality;
			}
			set
			{
				_SmoothingQuality = value;
				// Each appearance setter calls Invalidate, so the change shows on the next paint.
				Invalidate();
			}
		}

		[Category("ColorButton"), Description("Gradient Style")]
		public GradientStyles GradientStyle
		{
			get
			{
				return _GradientStyle;
			}
			set
			{
				_GradientStyle = value;
				Invalidate();
			}
		}

		[Category("ColorButton"), Description("Button Style")]
		public ButtonStyles ButtonStyle
		{
			get
			{
				return _ButtonStyle;
			}
			set
			{
				_ButtonStyle = value;
				Invalidate();
			}
		}

		[Category("ColorButton"), DefaultValue("Navy"), Description("The normal border color")]
		public Color NormalBorderColor
		{
			get
			{
				return _NormalBorderColor;
			}
			set
			{
				_NormalBorderColor = value;
				Invalidate();
			}
		}

		[Category("ColorButton"), DefaultValue("229, 151, 0"), Description("The hover border color")]
		public Color HoverBorderColor
		{
			get
			{
				return _HoverBorderColor;
			}
			set
			{
				_HoverBorderColor = value;
				Invalidate();
			}
		}

		[Category("ColorButton"), Description("Normal color A")]
		public Color NormalColorA
		{
			get
			{
				return _NormalColorA;
			}
			set
			{
				_NormalColorA = value;
				Invalidate();
			}
		}

		[Category("ColorButton"), Description("Normal color B")]
		public Color NormalColorB
		{
			get
			{
				return _NormalColorB;
			}
			set
			{
				_NormalColorB = value;
				Invalidate();
			}
		}

		[Category("ColorButton"), Description("Hover color A")]
		public Color HoverColorA
		{
			get
			{
				return _HoverColorA;
			}
			set
			{
				_HoverColorA = value;
				Invalidate();
			}
		}

		[Category("ColorButton"), Description("Hover color B")]
		public Color HoverColorB
		{
			get
			{
				return _HoverColorB;
			}
			set
			{
				_HoverColorB = value;
				Invalidate();
			}
		}

		[Category("ColorButton"), Description("Enable the button?"), DefaultValue(true)]
		public new bool Enabled
		{
			get
			{
				return base.Enabled;
			}
			set
			{
				// Hides the base Enabled property so _Active stays in step with it. The paint and
				// mouse logic reads _Active, not base.Enabled.
				_Active = value;
				base.Enabled = value;
				Invalidate();
			}
		}

		[Category("Appearance"), Description("The border style used to paint the control."), DefaultValue(typeof(BorderStyle), "None")]
		public BorderStyle BorderStyle
		{
			get
			{
				return _BorderStyle;
			}
			set
			{
				_BorderStyle = value;
				// Outside design mode, this setter and the next three do not repaint. The new
				// value only shows on the next repaint from another cause.
				if (base.DesignMode == true)
				{
					Invalidate();
				}
			}
		}

		[Category("Appearance"), Description("The width of the border used to paint the control."), DefaultValue(typeof(int), "1")]
		public int BorderWidth
		{
			get
			{
				return _BorderWidth;
			}
			set
			{
				_BorderWidth = value;
				if (DesignMode == true)
				{
					Invalidate();
				}
			}
		}

		[Category("Appearance"), Description("The radius of the curve used to paint the corners of the control."), DefaultValue(typeof(int), "3")]
		public int Curvature
		{
			get
			{
				return _Curvature;
			}
			set
			{
				_Curvature = value;
				if (DesignMode == true)
				{
					Invalidate();
				}
			}
		}

		[Category("Appearance"), Description("The style of the curves to be drawn on the control."), DefaultValue(typeof(CornerCurveStyle), "All")]
		public CornerCurveStyle CurveMode
		{
			get
			{
				return _CurveStyle;
			}
			set
			{
				_CurveStyle = value;
				if (DesignMode == true)
				{
					Invalidate();
				}
			}
		}

		[Category("Appearance"), DefaultValue(typeof(bool), "true"), Description("Show focus rectangles")]
		public bool ShowFocus
		{
			get
			{
				return _showFocus;
			}
			set
			{
				_showFocus = value;
				// Tying TabStop to this flag means a button without focus cues cannot be reached
				// with Tab.
				TabStop = value;
			}
		}

		[Category("Appearance"), DefaultValue(typeof(string), "Text"), Description("Button caption")]
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;
				Invalidate();
			}
		}

		#endregion


		#region "Events"

		protected override void OnPaint(PaintEventArgs e)
		{
			// The background is cleared first so that the transparent corners outside the rounded
			// or elliptical shape show BackColor.
			OnPaintBackground(e);

			switch (_SmoothingQuality)
			{
				case SmoothingQualities.None:
					e.Graphics.SmoothingMode = SmoothingMode.Default;
					break;
				case SmoothingQualities.HighSpeed:
					e.Graphics.SmoothingMode = SmoothingMode.HighSpeed;
					break;
				case SmoothingQualities.AntiAlias:
					e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
					break;
				case SmoothingQualities.HighQuality:
					e.Graphics.SmoothingMode = SmoothingMode.HighQuality;
					break;
			}

			LinearGradientMode gm;

			switch (_GradientStyle)
			{
				case GradientStyles.Horizontal:
					gm = LinearGradientMode.Horizontal;
					break;
				case GradientStyles.Vertical:
					gm = LinearGradientMode.Vertical;
					break;
				case GradientStyles.ForwardDiagonal:
					gm = LinearGradientMode.ForwardDiagonal;
					break;
				case GradientStyles.BackwardDiagonal:
					gm = LinearGradientMode.BackwardDiagonal;
					break;
				default:
					gm = LinearGradientMode.Vertical;
					break;
			}

			// Insets the client area by one pixel on each side so the outline fits. The default
			// 200x40 size gives (1,1,198,38).
			Rectangle r = new Rectangle(this.ClientRectangle.X + 1, this.ClientRectangle.Y + 1, this.ClientRectangle.Width - 2, this.ClientRectangle.Height - 2);
			// The width is measured with the ampersand included. The width of one "&" is
			// subtracted below so the caption stays centered once the ampersand is hidden.
			SizeF TextSize = e.Graphics.MeasureString(this.Text.Trim(), base.Font, r.Width);

			int indexOfMnemonic = base.Text.IndexOf("&");
			SizeF mnemonicSize;

			// The second test always holds when an ampersand is found, so any ampersand in Text
			// triggers the correction.
			if (indexOfMnemonic > -1 && indexOfMnemonic < base.Text.Length)
			{
				mnemonicSize = e.Graphics.MeasureString("&", base.Font, r.Width);
			}
			else
			{
				mnemonicSize = new SizeF(0, 0);
			}

			// Worked example: r.Width 198, text width 60 and ampersand width 10 give (198 - 50) /
			// 2 = 74. YPos adds 2 pixels below true vertical center.
			int XPos = (r.Width - (int)(TextSize.Width - mnemonicSize.Width)) / 2;
			int YPos = (r.Height - (int)TextSize.Height) / 2 + 2;

			if (_Active == true)
			{
				switch (_State)
				{
					case _States.Normal:
						LinearGradientBrush NormalBrush = new LinearGradientBrush(r, _NormalColorA, _NormalColorB, gm);
						switch (_ButtonStyle)
						{
							case ButtonStyles.Rectangle:
								e.Graphics.FillRectangle(NormalBrush, r);
								e.Graphics.DrawRectangle(new Pen(_NormalBorderColor, _BorderWidth), r);
								break;
							case ButtonStyles.Ellipse:
								e.Graphics.FillEllipse(NormalBrush, r);
								e.Graphics.DrawEllipse(new Pen(_NormalBorderColor, _BorderWidth), r);
								break;
							case ButtonStyles.RoundedCorners:
								if (this.Focused == true)
								{
									// When focused and in the Normal state, a light blue inner
									// border is drawn inside the outline.
									DrawRoundRect(e.Graphics, NormalBrush, new Pen(_NormalBorderColor, _BorderWidth), r, _Curvature, true, Color.LightBlue);

									if (this.ShowFocus == true)
									{
										// Insets the focus rectangle past the border. With
										// BorderWidth 1 and r (1,1,198,38), it is (4,4,192,33).
										Rectangle fRect = new Rectangle(r.Left + _BorderWidth + 2, r.Top + _BorderWidth + 2, r.Width - (2 * _BorderWidth) - 4, r.Height - (2 * _BorderWidth) - 3);
										ControlPaint.DrawFocusRectangle(e.Graphics, fRect);
									}
								}
								else
								{
									DrawRoundRect(e.Graphics, NormalBrush, new Pen(_NormalBorderColor, _BorderWidth), r, _Curvature, false, Color.Black);
								}
								break;
						}
						break;
					case _States.MouseOver:
						LinearGradientBrush HoverBrush = new LinearGradientBrush(r, _HoverColorA, _HoverColorB, gm);
						switch (_ButtonStyle)
						{
							case ButtonStyles.Rectangle:
								e.Graphics.FillRectangle(HoverBrush, r);
								e.Graphics.DrawRectangle(new Pen(_HoverBorderColor, _BorderWidth), r);
								break;
							case ButtonStyles.Ellipse:
								e.Graphics.FillEllipse(HoverBrush, r);
								e.Graphics.DrawEllipse(new Pen(_HoverBorderColor, _BorderWidth), r);
								break;
							case ButtonStyles.RoundedCorners:
								// The outer outline keeps the normal border color, while the hover
								// color appears only as the inner shaded border.
								DrawRoundRect(e.Graphics, HoverBrush, new Pen(_NormalBorderColor, _BorderWidth), r, _Curvature, true, _HoverBorderColor);

								if (this.Focused == true && this.ShowFocus == true)
								{
									Rectangle fRect = new Rectangle(r.Left + _BorderWidth + 2, r.Top + _BorderWidth + 2, r.Width - (2 * _BorderWidth) - 4, r.Height - (2 * _BorderWidth) - 3);
									ControlPaint.DrawFocusRectangle(e.Graphics, fRect);
								}
								break;
						}
						break;

					case _States.Clicked:
						LinearGradientBrush PressedBrush = new LinearGradientBrush(r, _HoverColorA, _HoverColorB, gm);
						// Both stops are the same grey, so this brush paints a flat fill. Only the
						// RoundedCorners style uses it; the other two styles use the hover
						// gradient.
						LinearGradientBrush ClickedBrush = new LinearGradientBrush(r, System.Drawing.Color.FromArgb(235, 235, 235), System.Drawing.Color.FromArgb(235, 235, 235), gm);
						switch (_ButtonStyle)
						{
							case ButtonStyles.Rectangle:
								e.Graphics.FillRectangle(PressedBrush, r);
								e.Graphics.DrawRectangle(new Pen(_HoverBorderColor, _BorderWidth), r);
								break;
							case ButtonStyles.Ellipse:
								e.Graphics.FillEllipse(PressedBrush, r);
								e.Graphics.DrawEllipse(new Pen(_HoverBorderColor, _BorderWidth), r);
								break;
							case ButtonStyles.RoundedCorners:
								DrawRoundRect(e.Graphics, ClickedBrush, new Pen(_NormalBorderColor, _BorderWidth), r, _Curvature, true, System.Drawing.Color.FromArgb(200, 200, 200));
								break;
						}
						break;
				}
				// The trimmed text is drawn, matching the string measured for XPos.
				e.Graphics.DrawString(this.Text.Trim(), base.Font, new SolidBrush(base.ForeColor), XPos, YPos, _hotkeyFmt);
			}
			else
			{
				// Disabled look: Normal colors, a fixed 1-pixel outline whatever BorderWidth is,
				// no inner border, and untrimmed text.
				LinearGradientBrush NormalBrush = new LinearGradientBrush(r, _NormalColorA, _NormalColorB, gm);
				switch (_ButtonStyle)
				{
					case ButtonStyles.Rectangle:
						e.Graphics.FillRectangle(NormalBrush, r);
						e.Graphics.DrawRectangle(new Pen(_NormalBorderColor, 1), r);
						break;
					case ButtonStyles.Ellipse:
						e.Graphics.FillEllipse(NormalBrush, r);
						e.Graphics.DrawEllipse(new Pen(_NormalBorderColor, 1), r);
						break;
					case ButtonStyles.RoundedCorners:
						DrawRoundRect(e.Graphics, NormalBrush, new Pen(_NormalBorderColor, 1), r, _Curvature, false, Color.Black);
						break;
				}
				e.Graphics.DrawString(this.Text, base.Font, new SolidBrush(base.ForeColor), XPos, YPos, _hotkeyFmt);
			}
		}

		protected override void OnMouseLeave(System.EventArgs e)
		{
			// While disabled, the base handler is not called either, so MouseLeave subscribers get
			// no event.
			if (_Active == true)
			{
				_State = _States.Normal;
				this.Invalidate();
				base.OnMouseLeave(e);
			}
		}

		protected override void OnMouseEnter(System.EventArgs e)
		{
			if (_Active == true)
			{
				_State = _States.MouseOver;
				this.Invalidate();
				base.OnMouseEnter(e);
			}
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			if (_Active == true)
			{
				// Mono raises Click from base.OnMouseUp, so it runs while the state is still Clicked.
				base.OnMouseUp(e);
				_State = _States.MouseOver;
				this.Invalidate();
			}
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (_Active == true)
			{
				// Clicked must be set before the base handler runs. Otherwise the following Click
				// would be filtered out by OnClick.
				_State = _States.Clicked;
				this.Invalidate();
				base.OnMouseDown(e);
			}
		}

		protected override void OnClick(System.EventArgs e)
		{
			if (_Active == true)
			{
				// Click reaches subscribers only while the state is Clicked. Every click path sets
				// that state before calling here.
				if (_State == _States.Clicked)
				{
					base.OnClick(e);
				}
			}
		}

		#endregion


		#region "Draw Rounded Rectangle"

		/// <summary>
		/// Builds a closed path from four corner arcs, in order top-right, bottom-right,
		/// bottom-left, top-left. CloseFigure joins them with straight edges. The fill goes first,
		/// then the optional inner border, then the outline on top.
		/// </summary>
		private void DrawRoundRect(System.Drawing.Graphics g, System.Drawing.Drawing2D.LinearGradientBrush b, Pen p, Rectangle r, int radius, bool innerBorder, System.Drawing.Color ibc)
		{
			int diameter;

			GraphicsPath path = new GraphicsPath();

			int border = 0;
			// For pens wider than 1 pixel, the top and right edges are pulled in by half the pen
			// width. For example, a width of 4 gives border 2.
			if (p.Width > 1)
			{
				border = DoubleToInt(p.Width / 2);
			}
			int XX = r.Width - 1 - border;
			int cornerRadius = 1;

			// A radius of 0 becomes 1. CurveMode None also forces a 1-pixel radius, which gives
			// nearly square corners.
			if (radius == 0)
			{
				radius++;
			}

			if (_CurveStyle == CornerCurveStyle.None)
			{
				cornerRadius = 1;
			}
			else
			{
				// The radius is clamped to half the width, then to half the height. With r 198x38,
				// a Curvature of 3 stays 3 (diameter 6), while 30 is reduced to 19 (diameter 38).
				if (radius > r.Width / 2)
				{
					cornerRadius = DoubleToInt(r.Width / 2);
				}
				else
				{
					cornerRadius = radius;
				}

				if (cornerRadius > r.Height / 2)
				{
					cornerRadius = DoubleToInt(r.Height / 2);
				}
			}

			diameter = 2 * cornerRadius;

			path.AddArc(r.X + XX - diameter, r.Y + border, diameter, diameter, 270, 90);
			path.AddArc(r.X + XX - diameter, r.Y + r.Height - diameter, diameter, diameter, 0, 90);
			path.AddArc(r.X, r.Y + r.Height - diameter, diameter, diameter, 90, 90);
			path.AddArc(r.X + border, r.Y, diameter, diameter, 180, 90);
			path.CloseFigure();

			g.FillPath(b, path);

			//Draw hover border

			if (innerBorder == true)
			{
				// The inner border is inset by BorderWidth on every side so it sits just inside
				// the outline.
				Rectangle r2 = new Rectangle(r.Left + _BorderWidth, r.Top + _BorderWidth, r.Width - (2 * _BorderWidth), r.Height - (2 * _BorderWidth));
				DrawHoverBorder(g, r2, _Curvature, ibc);
			}

			g.DrawPath(p, path);
			path.Dispose();
		}

		/// <summary>
		/// Draws eight 2-pixel segments in the given color at different alpha values. The top and
		/// left pieces (96 to 128) are fainter than the bottom and right pieces (160 to 228), which
		/// shades the edge. It uses the same radius clamping as DrawRoundRect, with no border
		/// offset.
		/// </summary>
		private void DrawHoverBorder(System.Drawing.Graphics g, Rectangle r, int radius, System.Drawing.Color bc)
		{
			Pen innerPen;

			int border = 0;
			int XX = r.Width - 1 - border;
			int cornerRadius = 1;

			if (radius == 0)
			{
				radius++;
			}

			if (_CurveStyle == CornerCurveStyle.None)
			{
				cornerRadius = 1;
			}
			else
			{
				if (radius > r.Width / 2)
				{
					cornerRadius = DoubleToInt(r.Width / 2);
				}
				else
				{
					cornerRadius = radius;
				}

				if (cornerRadius > r.Height / 2)
				{
					cornerRadius = DoubleToInt(r.Height / 2);
				}
			}

			int Diameter = 2 * cornerRadius;

			innerPen = new Pen(Color.FromArgb(96, bc), 2);
			g.DrawLine(innerPen, r.X + cornerRadius, r.Y, r.X + r.Width - cornerRadius, r.Y);
			innerPen.Dispose();
			innerPen = null;

			innerPen = new Pen(Color.FromArgb(162, bc), 2);
			g.DrawArc(innerPen, r.X + XX - Diameter, r.Y + border, Diameter, Diameter, 270, 90);
			innerPen.Dispose();
			innerPen = null;

			innerPen = new Pen(Color.FromArgb(112, bc), 2);
			g.DrawArc(innerPen, r.X + border, r.Y, Diameter, Diameter, 180, 90);
			innerPen.Dispose();
			innerPen = null;


			innerPen = new Pen(Color.FromArgb(192, bc), 2);
			// Runs along y = r.Y + r.Height, the bottom edge of the inset rectangle, from right to
			// left.
			g.DrawLine(innerPen, r.X + XX - cornerRadius, r.Y + r.Height, r.X + cornerRadius, r.Y + r.Height);
			innerPen.Dispose();
			innerPen = null;

			innerPen = new Pen(Color.FromArgb(210, bc), 2);
			g.DrawArc(innerPen, r.X + XX - Diameter, r.Y + r.Height - Diameter, Diameter, Diameter, 0, 90);
			innerPen.Dispose();
			innerPen = null;

			innerPen = new Pen(Color.FromArgb(160, bc), 2);
			g.DrawArc(innerPen, r.X, r.Y + r.Height - Diameter, Diameter, Diameter, 90, 90);
			innerPen.Dispose();
			innerPen = null;

			innerPen = new Pen(Color.FromArgb(128, bc), 2);
			g.DrawLine(innerPen, r.X, r.Y + r.Height - cornerRadius, r.X, r.Y + cornerRadius);
			innerPen.Dispose();
			innerPen = null;

			innerPen = new Pen(Color.FromArgb(228, bc), 2);
			g.DrawLine(innerPen, r.X + XX, r.Y + cornerRadius, r.X + XX, r.Y + r.Height - cornerRadius);
			innerPen.Dispose();
			innerPen = null;
		}

		#endregion


		#region "Helpers"

		/// <summary>
		/// Converts through the value's string form to decimal and floors it. For example, 2.5
		/// gives 2 and -1.5 gives -2.
		/// </summary>
		public static int DoubleToInt(double value)
		{
			return decimal.ToInt32(decimal.Floor(decimal.Parse(value.ToString())));
		}

		#endregion


		#region IButtonControl member

		public DialogResult DialogResult
		{
			set
			{
				// Values outside the DialogResult enum are ignored, and the previous value is
				// kept.
				if (System.Enum.IsDefined(typeof(DialogResult), value))
				{
					_dialogResult = value;
				}
			}
			get
			{
				return _dialogResult;
			}
		}

		public void PerformClick()
		{
			// CanSelect must be true, which requires the control to be visible and enabled. The
			// button then goes through the same paint, Click and reset sequence as a mnemonic
			// press.
			if (this.CanSelect)
			{
				_State = _States.Clicked;
				Invalidate();
				using (Graphics g = Graphics.FromHwnd(Handle)) OnPaint(new PaintEventArgs(g, ClientRectangle));

				this.OnClick(EventArgs.Empty);
				Thread.Sleep(50);

				this.OnMouseLeave(EventArgs.Empty);
			}
		}

		public void NotifyDefault(bool value)
		{
			// The protected IsDefault property of ButtonBase is updated only when the value
			// actually changes.
			if (IsDefault != value)
			{
				IsDefault = value;
			}
		}

		#endregion

	}

	#region Designer

	public class ColorButtonDesigner : System.Windows.Forms.Design.ControlDesigner
	{

		/// <summary>
		/// Removes these properties from the design-time property grid, including the hidden
		/// Enabled. They can still be set in code.
		/// </summary>
		protected override void PostFilterProperties(System.Collections.IDictionary Properties)
		{
			Properties.Remove("AllowDrop");
			Properties.Remove("BackgroundImage");
			Properties.Remove("ContextMenu");
			Properties.Remove("FlatStyle");
			Properties.Remove("Image");
			Properties.Remove("ImageAlign");
			Properties.Remove("ImageIndex");
			Properties.Remove("ImageList");
			Properties.Remove("TextAlign");
			Properties.Remove("Enabled");
		}

	}

	#endregion

}
