/*
 * A generic mutable pair of two reference-type values that raises PropertyChanged with "First" or
 * "Second" when that value is replaced by a different reference.
 */
using Telerik.WinControls.Data;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
	using System.ComponentModel;
	using Telerik.WinControls.Primitives;

	using Telerik.WinControls.Commands;

	[EditorBrowsable(EditorBrowsableState.Never)]
	public class ClassPair<TFirst, TSecond> : INotifyPropertyChanged
		where TFirst : class
		where TSecond : class
	{
		private TFirst first;

		private TSecond second;

		public ClassPair()
		{ 
		
		}

		/// <summary>
		/// The values go through the setters; no handler can be attached yet, so no event is
		/// observed.
		/// </summary>
		public ClassPair(TFirst first, TSecond second)
		{ 
			this.First = first;
			this.Second = second;
		}

		public TFirst First
		{
			get
			{
				return this.first;
			}
			set
			{
				// With the class constraint, != compares references, so assigning a distinct but
				// equal object still raises the event.
				if (this.first != value)
				{
					this.first = value;
					this.OnPropertyChanged("First");
				}
			}
		}

		public TSecond Second
		{
			get
			{
				return this.second;
			}
			set
			{
				if (this.second != value)
				{
					this.second = value;
					this.OnPropertyChanged("Second");
				}
			}

		}

		#region INotifyPropertyChanged Members

		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Does nothing when no handler is subscribed.
		/// </summary>
		private void OnPropertyChanged(string propertyName)
		{
			if (this.PropertyChanged != null)
				this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));

		}

		#endregion

	}

}
