using System.IO;
using System.Net;

namespace Imaging.Framework.Html
{
	/// <summary>Text helpers of the HTML reader.</summary>
	internal static class Humanizer
	{
		/// <summary>Decodes the character entities of HTML text (&amp;nbsp;, &amp;lt;, &amp;#169; ...).</summary>
		public static string Parse(string text)
		{
			return WebUtility.HtmlDecode(text);
		}

		/// <summary>The absolute form of a file path.</summary>
		public static string GetFullPath(string path)
		{
			return Path.GetFullPath(path);
		}
	}
}
