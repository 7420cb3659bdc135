/*
 * Holds link data for an element: href, target and name strings, which read back as empty when
 * unset, plus an active flag.
 */
namespace Imaging.Framework.Html
{
	internal class ElementInfo : Element
	{
		private string href;
		private string target;
		private string name;
		private bool active;

		/// <summary>
		/// New instances start disabled.
		/// </summary>
		public ElementInfo()
		{
		    this.SetEnabled(false);
		}

		public string Href()
		{
			if(this.href == null)
				return string.Empty;
			return this.href;
		}

		public void Href(string value)
		{
			this.href = value;
		}

		public string Target()
		{
			if(this.target == null)
				return string.Empty;
			return this.target;
		}

		public void Target(string value)
		{
			this.target = value;
		}

		public string Name()
		{
			if(this.name == null)
				return string.Empty;
			return this.name;
		}

		public void Name(string value)
		{
			this.name = value;
		}

		public bool IsActive()
		{
			return this.active;
		}

		public void IsActive(bool value)
		{
			active = value;
		}

	}
}
