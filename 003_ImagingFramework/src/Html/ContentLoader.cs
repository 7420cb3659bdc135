using System;
using System.Text;
using System.Collections;
using System.IO;
using System.Drawing;
using System.Net;

namespace Imaging.Framework.Html
{
    internal class ContentLoader
    {
        /// <summary>
        /// Holds strings and images under their address. Each lookup uses 'as', so an entry of the
        /// other type reads as a miss and the content is loaded again.
        /// </summary>
        private static Hashtable _cache = new Hashtable(StringComparer.InvariantCultureIgnoreCase);

        public static string ReadText(string url, bool throwIfNotFound)
        {
            return ReadTextContent(url, throwIfNotFound);
        }
        public static Image LoadImage(string url, bool throwIfNotFound)
        {
            return GetImage(url, throwIfNotFound);
        }

        public static string ReadTextFrom(string baseUrl, string url, bool throwIfNotFound)
        {
            string rurl = GetRelativeUrl(baseUrl, url);
            return ReadTextContent(rurl, throwIfNotFound);
        }
        public static Image LoadImageFrom(string baseUrl, string url, bool throwIfNotFound)
        {
            string rurl = GetRelativeUrl(baseUrl, url);
            return GetImage(rurl, throwIfNotFound);
        }


        public static bool IsAvailable(string baseUrl, string url)
        {
            string rurl = GetRelativeUrl(baseUrl, url);

            if (rurl.StartsWith("http://") && _cache[rurl] == null)
            {
                return false;
            }
            return true;
        }

        public static void ClearCache()
        {
            _cache.Clear();
        }

        public static string ReadTextContent(string url, bool throwIfNotFound)
        {
            string text = _cache[url] as string;
            if (text != null)
            {
                return text;
            }

            if (url.StartsWith("res://", StringComparison.OrdinalIgnoreCase))
            {
                using (Stream stream = ResourceLoader.GetStream(url.Substring(6)))
                {
                    using (StreamReader streamReader = new StreamReader(stream, System.Text.Encoding.Default))
                    {
                        return streamReader.ReadToEnd();
                    }
                }
            }
            if (url.StartsWith("www.", StringComparison.OrdinalIgnoreCase))
            {
                url = "http://" + url;
            }
            if (throwIfNotFound && url.StartsWith("http://", StringComparison.OrdinalIgnoreCase))
            {
                WebRequest req = HttpWebRequest.Create(url);
                using (WebResponse resp = req.GetResponse())
                {
                    using (Stream stream = resp.GetResponseStream())
                    {
                        using (StreamReader sr = new StreamReader(stream, System.Text.Encoding.Default))
                        {
                            text = sr.ReadToEnd();
                            _cache[url] = text;
                            return text;
                        }
                    }
                }
            }
            else if (File.Exists(url))
            {
                using (StreamReader sr = new StreamReader(url, System.Text.Encoding.Default))
                {
                    return sr.ReadToEnd();
                }
            }
            return null;
        }

        private static Image GetImage(string url, bool throwIfNotFound)
        {
            Image image = _cache[url] as Image;
            if (image != null)
            {
                return image;
            }

            if (url.StartsWith("res://"))
            {
                return ResourceLoader.GetImage(url.Substring(6));
            }
            if (throwIfNotFound && url.StartsWith("http://"))
            {
                WebRequest req = HttpWebRequest.Create(url);
                using (WebResponse resp = req.GetResponse())
                {
                    using (Stream stream = resp.GetResponseStream())
                    {
                        image = Image.FromStream(stream);
                        // Image.FromStream needs its stream open for as long as the image lives,
                        // and Image.FromFile keeps the file locked. Each image is therefore copied
                        // into a new Bitmap and the original is disposed before the copy is
                        // cached.
                        Bitmap bmp = new Bitmap(image);
                        image.Dispose();
                        _cache[url] = bmp;
                        return bmp;
                    }
                }
            }
            else if (File.Exists(url))
            {
                image = Image.FromFile(url);
                Bitmap bmp = new Bitmap(image);
                image.Dispose();
                _cache[url] = bmp;
                return bmp;
            }
            return null;
        }
        private static string GetRelativeUrl(string baseUrl, string url)
        {
            if (baseUrl == null)
            {
                baseUrl = string.Empty;
            }
            if (baseUrl.StartsWith("www."))
            {
                baseUrl = "http://" + baseUrl;
            }
            if (url.StartsWith("www."))
            {
                url = "http://" + url;
            }
            if (url.StartsWith("res://"))
            {
                return url;
            }
            if (url.StartsWith("http://"))
            {
                return url;
            }
            if (baseUrl.StartsWith("http://"))
            {
                int pos = baseUrl.IndexOf('/', 8);
                if (pos > -1)
                {
                    baseUrl = baseUrl.Substring(0, pos);
                }
                if (!url.StartsWith("/"))
                {
                    url = "/" + url;
                }
                return baseUrl + url;
            }
            if (url.StartsWith("file:///"))
            {
                url = url.Substring(8);
                url = Path.GetFullPath(url);
                if (url.Length > 2 && url[1] == ':')
                {
                    return url;
                }
            }

            // With an empty base the reference is left alone, and GetFullPath resolves it against
            // the process's current directory.
            if (baseUrl.Length > 0)
            {
                string dir = Path.GetDirectoryName(baseUrl);
                url = Path.Combine(dir, url);
            }

            url = url.Replace('/', '\\');
            return Path.GetFullPath(url);
        }
    }

}
