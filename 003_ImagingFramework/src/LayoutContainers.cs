using System.Windows.Forms;

namespace Imaging.Framework
{
	/// <summary>
	/// A stack layout which arranges its children horizontally.
	/// </summary>
	/// <seealso cref="StackLayout"/>
	internal class HorizontalStackLayout : StackLayout
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="T:HorizontalStackLayout"/> class.
		/// </summary>
		public HorizontalStackLayout(TextStyle layoutContainerParent)
			: base(layoutContainerParent, true)
		{ 
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="T:HorizontalStackLayout"/> class.
		/// </summary>
		public HorizontalStackLayout()
			: this(null)
		{ 
		}
	}

	/// <summary>
	/// A stack layout which arranges its children vertically.
	/// </summary>
	/// <seealso cref="StackLayout"/>
	internal class VerticalStackLayout : StackLayout
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="T:VerticalStackLayout"/> class.
		/// </summary>
		public VerticalStackLayout(TextStyle layoutContainer)
			: base(layoutContainer, false)
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="T:VerticalStackLayout"/> class.
		/// </summary>
		public VerticalStackLayout()
			: this(null)
		{
		}
	}
}
