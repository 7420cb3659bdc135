/*
 * Lays out a panel's enabled children in wrapping lines: rows when the Horizontal flag is set,
 * columns otherwise. RenderChildren walks the children in order and moves a running origin,
 * starting a new line when the next tile would pass the visible bounds; the gaps come from the
 * container's FixedSize. RenderOverlay reads the positions RenderChildren wrote, splits the
 * children into lines by Y (rows) or X (columns), and hands each run to DistributeHorizontal or
 * DistributeVertical. IsRightToLeft mirrors the flow so that lines start at the right edge.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Imaging.Framework
{
	internal class FlowPanel : PanelElement
	{
		/// <summary>
		/// スプリットタイル配置各指定
		/// </summary>
		/// <param name="owner">スタイル</param>
		/// <param name="horizontal">横方向に並べるか</param>
		public FlowPanel(TextStyle owner, bool horizontal) : base()
		{
			// init from Owner
			this.SetHost(owner);

			// init orientation
			this.SetFlag(ElementFlags.Horizontal, horizontal);
		}

		/// <summary>
		/// スプリットタイル配置各指定（縦方向）
		/// </summary>
		/// <param name="owner">スタイル</param>
		public FlowPanel(TextStyle owner) : this(owner, false)
		{
		}

		/// <summary>
		/// スプリットタイル配置各指定(親なし)
		/// </summary>
		/// <param name="horizontal">横方向に並べるか</param>
		public FlowPanel(bool horizontal) : this(null, horizontal)
		{
		}

		/// <summary>
		/// スプリットタイル配置各指定(親なし/縦方向)
		/// </summary>
		public FlowPanel() : this(null, false)
		{
		}

		/// <summary>
		/// タイル表示方向設定
		/// </summary>
		public Orientation Orientation
		{
			get
			{
				if (!this.HasFlag(ElementFlags.Horizontal))
					return Orientation.Vertical;
				else
					return Orientation.Horizontal;
			}
			set
			{
				// RequestLayout runs only when SetFlag returns true, so assigning the current
				// orientation again triggers nothing.
				if (this.SetFlag(ElementFlags.Horizontal, value == Orientation.Horizontal))
					this.RequestLayout();
			}
		}

		/// <summary>
		/// タイルレイアウト
		/// </summary>
		/// <param name="graphics"></param>
		protected override void RenderChildren(Graphics graphics)
		{
			if (this.IsArranged)
			{
				Rectangle	_clipRect = this.GetVisibleBounds();//単独矩形データ
				Point		_origin   = _clipRect.Location;
				bool		_horz     = this.HasFlag(ElementFlags.Horizontal);//位置決定判定式

				TextStyle		_container = this.Container;
				int width
					 , height
					 , maxWidth = 0
					 , maxHeight	= 0;
				bool	fSplitted
					 , firstInCell	= true;

				// FixedSize supplies the gaps: Width goes between neighbours in a row and between
				// columns, Height between neighbours in a column and between rows.
				width      = _container.FixedSize.Width;
				height     = _container.FixedSize.Height;
				fSplitted  = IsRightToLeft;
				maxWidth   = 0;
				firstInCell= true;

				// When IsRightToLeft is set, lines start at the right edge and grow leftward. A
				// vertical flow gets a huge width so columns never run out of room, and the pass
				// after the loop moves them back.
				if (fSplitted)
				{
					// _clipRect is a Rectangle struct copy, so widening it affects only this pass.
					if (!_horz)
						_clipRect.Width = 1000000;
					_origin.X += _clipRect.Width;
				}

				var tiles = Children;
				foreach(Element _tile in tiles)
					if (_tile.IsEnabled)
					{
						// Arranged tiles are painted here, before this pass sets their location.
						if (_tile.IsArranged)
							_tile.OnPaint2(graphics);

						if (!fSplitted)
						{
							if (_horz)
							{
								// The firstInCell guard keeps a tile wider than the bounds on the
								// current row instead of opening empty rows. Example: with the
								// clip from X 0 to 100, a gap of 5 and tiles 40 wide, tiles go to
								// 0 and 45 and the origin moves to 90; the third tile (90+40 >
								// 100) wraps to X 0 on the next row.
								if (!firstInCell && (_origin.X + _tile.Width > _clipRect.Right))
								{
									firstInCell = true;
									_origin.Y += maxHeight + height;
									_origin.X = _clipRect.X;
									maxHeight = 0;
								}

								_tile.SetLocation(_origin);

								// A zero-width tile gets a location but no advance or gap, and
								// leaves firstInCell as it was.
								if (_tile.Width > 0)
								{
									firstInCell = false;
									maxHeight = Math.Max(maxHeight, _tile.Height);
									_origin.X += _tile.Width + width;
								}
							}
							else
							{
								if (!firstInCell && (_origin.Y + _tile.Height > _clipRect.Bottom))
								{
									firstInCell = true;
									_origin.X += maxWidth + width;
									_origin.Y = _clipRect.Y;
									maxWidth = 0;
								}
								
								_tile.SetLocation(_origin);

								if (_tile.Height > 0)
								{
									firstInCell = false;
									maxWidth = Math.Max(maxWidth, _tile.Width);
									_origin.Y += _tile.Height + height;
								}
							}
						}
						else if (_horz)
						{
							if (!firstInCell && (_origin.X - _tile.Width < _clipRect.X))
							{
								firstInCell = true;
								_origin.Y += maxHeight + height;
								_origin.X = _clipRect.Right;
								maxHeight = 0;
							}
							
							// In right-to-left rows the origin marks the right edge of the next
							// slot, so the tile is placed to its left.
							_tile.SetLocation(new Point(_origin.X - _tile.Width, _origin.Y));

							if (_tile.Width > 0)
							{
								firstInCell = false;
								maxHeight = Math.Max(maxHeight, _tile.Height);
								_origin.X -= _tile.Width + width;
							}
						}
						else
						{
							if (!firstInCell && (_origin.Y + _tile.Height > _clipRect.Bottom))
							{
								firstInCell = true;
								_origin.X -= maxWidth + width;
								_origin.Y = _clipRect.Y;
								maxWidth = 0;
							}

							_tile.SetLocation(new Point(_origin.X - _tile.Width, _origin.Y));

							if (_tile.Height > 0)
							{
								firstInCell = false;
								maxWidth = Math.Max(maxWidth, _tile.Width);
								_origin.Y += _tile.Height + height;
							}
						}
					}

				// Shifts every column so that the leftmost one starts at the clip's left edge.
				// Example: with clip X 0, the origin starts at 1000000 and one column of 30-wide
				// tiles sits at 999970. origin.X becomes 1000000 - 30, the offset is 999970, and
				// the tiles move to X 0. When firstInCell is true after a wrap, the origin already
				// sits one gap left of the last filled column, so adding width returns to its left
				// edge.
				if (fSplitted && !_horz)
				{
					if (firstInCell)
						_origin.X += width;
					else
						_origin.X -= maxWidth;

					int _xOffset = _origin.X - _clipRect.X;
					foreach(Element _tile in tiles)
						if (_tile.IsEnabled)
						{
							_origin = _tile.Location;
							_origin.X -= _xOffset;
							_tile.SetLocation(_origin);
						}
				}
			}
		}

		/// <summary>
		/// 一つ一つの領域にタイルオブジェクトをあてはめていく…感じ
		/// </summary>
		/// <param name="graphics"></param>
		protected override void RenderOverlay(Graphics graphics)
		{
			if (this.HasChildren)
			{
				TextStyle		_container	= this.Container;
				Rectangle	_clipRect	= this.GetVisibleBounds();
				int		i;

				// Skips leading disabled children; if all of them are disabled, nothing is
				// distributed.
				for (i = 0;
					 i < base.Children.Count && !base.Children[i].IsEnabled;		//タイル上限までカウントアップしつつ、
					 i++);						//アイテムが有効になるまで回す

				if (i < base.Children.Count)		//有効かつタイル上限内に収まっていたら実行
				{
					//横切り判定
					if (this.HasFlag(ElementFlags.Horizontal))
					{
						SpacingMode _alignment = _container.HorizontalAlignment;

						// None and Distribute2 leave the positions from RenderChildren untouched.
						if (_alignment == SpacingMode.None || _alignment == SpacingMode.Distribute2)
							return;

						// A new row starts where an enabled child's Y is greater than the current
						// row's. The run from i up to that child, disabled children included, is
						// distributed as one row.
						int _currentPriority = base.Children[i].Y;
						for (int j = i + 1; j < base.Children.Count; j++)
						{
							Element _tile = base.Children[j];

							if ((_tile.IsEnabled)
								&& (_tile.Y > _currentPriority))
							{
								this.DistributeHorizontal(_clipRect, _alignment, i, j - i);
								i = j;
								_currentPriority = _tile.Y;
							}
						}

						// The last line runs from i to the end of the list.
						this.DistributeHorizontal(
							_clipRect,
							_alignment,
							i,
							base.Children.Count - i);
					}
					else	//縦切り判定
					{
						SpacingMode _alignment = _container.VerticalAlignment;

						if (_alignment == SpacingMode.None || _alignment == SpacingMode.Distribute2)
							return;

						int _currentPriority = base.Children[i].X;

						if (!this.IsRightToLeft)
						{
							for (int j = i + 1; j < base.Children.Count; j++)
							{
								Element _tile = base.Children[j];

								if ((_tile.IsEnabled)
									&& (_tile.X > _currentPriority))
								{
									this.DistributeVertical(_clipRect, _alignment, i, j - i);
									i = j;
									_currentPriority = _tile.X;
								}
							}
						}
						else
						{
							// Right-to-left columns advance leftward, so a new column is detected
							// when an enabled child's right edge lies left of the current column's
							// right edge.
							_currentPriority += base.Children[i].Width;
							for (int j = i + 1; j < base.Children.Count; j++)
							{
								Element _tile = base.Children[j];

								if ((_tile.IsEnabled)
									&& (_tile.X + _tile.Width < _currentPriority))
								{
									this.DistributeVertical(_clipRect, _alignment, i, j - i);
									i = j;
									_currentPriority = _tile.X + _tile.Width;
								}
							}
						}

						this.DistributeVertical(
							_clipRect,
							_alignment,
							i,
							base.Children.Count - i);
					}
				}
			}
		}
	}
}
