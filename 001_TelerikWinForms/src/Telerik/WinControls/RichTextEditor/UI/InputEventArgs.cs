using System;
using System.Windows.Forms;

namespace Telerik.WinControls.RichTextEditor.UI
{
	/// <summary>
	/// Mouse button arguments of the editor's elements: the WinForms arguments plus a Handled flag
	/// that stops the event from going on, and the position relative to an element.
	/// </summary>
	public class MouseButtonEventArgs : MouseEventArgs
	{
		public MouseButtonEventArgs(MouseEventArgs e)
			: base(e.Button, e.Clicks, e.X, e.Y, e.Delta)
		{
		}

		public bool Handled { get; set; }

		public int ClickCount
		{
			get { return this.Clicks; }
		}
	}

	public static class MouseEventArgsExtensions
	{
		/// <summary>
		/// The mouse position (control coordinates) in the coordinates of the given element.
		/// </summary>
		public static Point GetPosition(this MouseEventArgs e, RadElement relativeTo)
		{
			if (relativeTo == null)
			{
				return e.Location;
			}

			return relativeTo.PointFromControl(e.Location);
		}
	}

	/// <summary>
	/// Raised when a thumb drag starts, with the start point in the thumb's coordinates.
	/// </summary>
	public class DragStartedEventArgs : EventArgs
	{
		public DragStartedEventArgs(double horizontalOffset, double verticalOffset)
		{
			this.HorizontalOffset = horizontalOffset;
			this.VerticalOffset = verticalOffset;
		}

		public double HorizontalOffset { get; private set; }

		public double VerticalOffset { get; private set; }
	}

	/// <summary>
	/// Raised on each mouse move of a thumb drag, with the change since the previous move.
	/// </summary>
	public class DragDeltaEventArgs : EventArgs
	{
		public DragDeltaEventArgs(double horizontalChange, double verticalChange)
		{
			this.HorizontalChange = horizontalChange;
			this.VerticalChange = verticalChange;
		}

		public double HorizontalChange { get; private set; }

		public double VerticalChange { get; private set; }
	}

	/// <summary>
	/// Raised when a thumb drag ends.
	/// </summary>
	public class DragCompletedEventArgs : EventArgs
	{
		public DragCompletedEventArgs(bool canceled)
			: this(0, 0, canceled)
		{
		}

		public DragCompletedEventArgs(double horizontalChange, double verticalChange, bool canceled)
		{
			this.HorizontalChange = horizontalChange;
			this.VerticalChange = verticalChange;
			this.Canceled = canceled;
		}

		public double HorizontalChange { get; private set; }

		public double VerticalChange { get; private set; }

		public bool Canceled { get; private set; }
	}

	/// <summary>
	/// What an image adorner's thumb does while dragged.
	/// </summary>
	public enum DragType
	{
		None,
		Size,
		Rotate
	}
}
